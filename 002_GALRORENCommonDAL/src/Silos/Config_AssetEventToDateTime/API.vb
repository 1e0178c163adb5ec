' Runs the stored procedure usp_System_ProcessConfig_AssetEventToDateTime, with no parameters,
' against the database named by the credentials given to the constructor, and returns a ProcResult
' describing the run. Execute records the activity time and shows the busy indicator. It opens a
' connection and routes server info messages through Proc_InfoMessage into the shared _infoMessage
' builder. Exceptions from opening or executing are caught and passed to Finalise rather than
' rethrown. Cache expiry and connection cleanup follow every run, and the indicator is hidden on
' every exit.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient

Namespace Silos.Config_AssetEventToDateTime

    Public Class API

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Proc_InfoMessage fills this during a run, and the Finally block then hands it to the
        ''' result.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of DAL.Framework.CacheItem) = New BlockingCollection(Of DAL.Framework.CacheItem)
        Friend Property CacheName As String = "Config_AssetEventToDateTime"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id, so both a missing id and a
                ' duplicated id give False.
                Return CacheItemList.Where(Function(item As DAL.Framework.CacheItem) item.CacheItemID = id).Count() = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        Public Function [Execute]() As DAL.Framework.ProcResult

            Dim sqlParameters As New List(Of SqlParameter)
            Dim procedureError As String = Nothing

            Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try

                Dim procResult As New DAL.Framework.ProcResult With {
                    .ProcName = "usp_System_ProcessConfig_AssetEventToDateTime",
                    .RootName = "Config_AssetEventToDateTime",
                    .Parameters = sqlParameters,
                    .ProcType = Common.DAL.Constants.Enums.ProcType.PROCESS
                }

                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim cnl As New DAL.Framework.Connection()
                Dim cmd As New SqlCommand
                Dim startTicks As Long = Date.Now.Ticks

                ' This is reset on each call before the connection opens. If opening fails,
                ' the Finally block stores this empty builder.
                _infoMessage = New StringBuilder()
                Try

                    ' OpenConn reports failure by returning False, so its ConnectionError becomes
                    ' the exception message that the general Catch records.
                    If Not cnl.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cnl.ConnectionError)
                    End If

                    cmd.Connection = cnl.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Common.DAL.Constants.Enums.DBProcData.usp_System_ProcessConfig_AssetEventToDateTime)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(sqlParameters.ToArray)

                    ' Attached before execution so messages the procedure emits while running are
                    ' captured.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    procResult.Finalise(procedureError, startTicks)

                Catch sqlEx As SqlException
                    procResult.Finalise(procedureError, startTicks, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    procResult.Finalise(procedureError, startTicks, Nothing, ex, Nothing)
                Finally
                    ' Assigned in Finally so messages gathered before a failure still reach the
                    ' caller.
                    procResult.Information = _infoMessage
                    ' Connection stays Nothing when opening failed, because it is only set after
                    ' OpenConn succeeds.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs after success and failure alike.
                    CacheExpiry.ExpireProcessRelatedCache()
                    cnl?.CloseConn()
                    cnl.Dispose()
                End Try

                Return procResult

            Finally
                ' Hides the indicator even when building the result or the connection throws.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
