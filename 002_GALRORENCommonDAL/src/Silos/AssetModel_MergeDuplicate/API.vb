' Runs the usp_ProcessAssetModel_MergeDuplicate procedure for a pair of asset model IDs and
' reports the outcome as a ProcResult. Execute opens a connection and attaches Proc_InfoMessage so
' server messages collect in _infoMessage. It then runs the command and reads the AssetModelID
' parameter back as the return value. The inner Finally block always stores the messages, detaches
' the handler, expires related cache and closes the connection.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetModel_MergeDuplicate
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Recreated at the start of each Execute and filled by Proc_InfoMessage while the
        ''' procedure runs.
        ''' </summary>
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "AssetModel_MergeDuplicate"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Failures are not thrown to the caller; they are recorded on the returned ProcResult
        ''' through Finalise.
        ''' </summary>
        Public Function Execute(Optional ByVal AssetModelID As Integer? = Nothing, Optional ByVal NewAssetModelID As Integer? = Nothing) As ProcResult
            Dim params As New List(Of SqlClient.SqlParameter)
            Dim compositeUsernameForAuditLogging As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try

                ' Input/output, so the procedure can hand a value back through it after execution.
                params.Add(Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.InputOutput, AssetModelID))
                params.Add(Helpers.ParameterHelper.CreateParameter("NewAssetModelID", SqlDbType.Int, ParameterDirection.Input, NewAssetModelID))

                Dim procResult As New ProcResult With {.ProcName = "usp_ProcessAssetModel_MergeDuplicate", .RootName = "AssetModel_MergeDuplicate", .Parameters = params, .ProcType = Constants.Enums.ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()

                Dim connection As New Connection
                Dim cmd As New SqlClient.SqlCommand
                Dim runDateTicks = Date.Now.Ticks
                _infoMessage = New StringBuilder
                Try
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
                    cmd.Connection = connection.Conn
                    cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAssetModel_MergeDuplicate)
					cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(params.ToArray)

                    'set up handler to capture all proc messages
                    ' Attached before the procedure runs so every message it prints is collected.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    'set return value
                    If cmd.Parameters("@AssetModelID").Value Is DBNull.Value Then
                        procResult.ReturnValue = Nothing
                    Else
                        procResult.ReturnValue = cmd.Parameters("@AssetModelID").Value
                    End If

                    'manually expire cache
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(19334)

					procResult.Finalise(compositeUsernameForAuditLogging, runDateTicks)
                Catch sqlex As SqlClient.SqlException
                    ' SQL errors go in the fifth Finalise argument and other failures in the
                    ' fourth, which keeps the two kinds apart.
                    procResult.Finalise(compositeUsernameForAuditLogging, runDateTicks, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    procResult.Finalise(compositeUsernameForAuditLogging, runDateTicks, Nothing, ex)
                Finally
                    ' Set in Finally so that messages printed before a failure are still returned.
                    procResult.Information = _infoMessage
                    If Not cmd.Connection Is Nothing Then
                        ' Detached before closing, so later messages on that connection no longer
                        ' append to this instance's builder.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
					' Runs on success and failure alike, before the connection is closed.
					CacheExpiry.ExpireProcessRelatedCache()
					If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()
                End Try
                Return procResult
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, ByVal e As Global.Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            ' Called for each informational message, such as PRINT output, while the handler is
            ' attached; each one becomes a line.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
