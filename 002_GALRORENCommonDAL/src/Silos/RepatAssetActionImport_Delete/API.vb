' Runs the usp_ProcessRepatAssetActionImport_Delete stored procedure for an optional
' RepatAssetActionID and reports the outcome through a ProcResult rather than by throwing. Execute
' opens a Framework.Connection with the stored credentials and hooks the connection's InfoMessage
' event, so Proc_InfoMessage gathers server messages into _infoMessage while the proc runs.
' Whether the call succeeds or fails, the gathered messages are attached to the result.
' CacheExpiry.ExpireProcessRelatedCache then clears the RepatAssetAction and SalesOrderLine repat
' cache lists held by APSV.DataLayer.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data

Namespace Silos.RepatAssetActionImport_Delete

    Public Class API

#Region " Attributes "

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Holds the server messages of the current Execute call. A new builder is created at the
        ''' start of each call, and that call's ProcResult keeps a reference to it.
        ''' </summary>
        Private _infoMessage As StringBuilder

#End Region

#Region " Caching "

        Friend Property CacheItemList As BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem) = New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "RepatAssetActionImport_Delete"

        ''' <summary>
        ''' True only when exactly one cached item has this id, so an empty list and a duplicated id
        ''' both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' RepatAssetActionID defaults to Nothing and is passed as is to
        ''' ParameterHelper.CreateParameter as the proc's only input.
        ''' </summary>
        Public Function [Execute](Optional RepatAssetActionID As Integer? = Nothing) As _
            GALROREN.Common.DAL.Framework.ProcResult

            ' setup the process result
            Dim procResult As GALROREN.Common.DAL.Framework.ProcResult

            ' setup validation
            Dim paramList As New List(Of SqlClient.SqlParameter)
            Dim validationResult As String = Nothing

            ' update last activity
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try

                ' add the parameters
                paramList.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("RepatAssetActionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionID))

                procResult = New GALROREN.Common.DAL.Framework.ProcResult With {
                    .ProcName = "usp_ProcessRepatAssetActionImport_Delete",
                    .RootName = "RepatAssetActionImport_Delete",
                    .Parameters = paramList,
                    .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS
                }

                ' show the hourglass
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                ' setup the db connection and command objects
                Dim conn As New GALROREN.Common.DAL.Framework.Connection
                ' Created up front so the Finally block can test sqlCmd.Connection even when
                ' opening failed. In that case Connection is still Nothing and the handler removal
                ' is skipped.
                Dim sqlCmd As New SqlClient.SqlCommand

                ' init the ticker
                Dim queryStartTicks As Long = Date.Now.Ticks

                ' setup to catch any info or errors from the proc, to write to the Transaction history
                _infoMessage = New StringBuilder
                Try

                    ' open the db connection
                    If (Not (conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password))) Then
                        ' The connection error text becomes an ordinary exception, which the
                        ' generic Catch below turns into a failed ProcResult.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' setup the command object
                    sqlCmd.Connection = conn.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessRepatAssetActionImport_Delete)
                    sqlCmd.CommandText = procResult.ProcName

                    ' assign the parameters
                    sqlCmd.Parameters.AddRange(paramList.ToArray)

                    ' Attached once the connection is open, so every message raised while the proc
                    ' runs reaches Proc_InfoMessage.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' execute the sp
                    sqlCmd.ExecuteNonQuery()

                    ' all done
                    procResult.Finalise(validationResult, queryStartTicks)

                Catch sqlEx As SqlClient.SqlException

                    ' aw, balls..
                    procResult.Finalise(validationResult, queryStartTicks, sqlException:=sqlEx)

                Catch ex As Exception

                    ' bugger..
                    procResult.Finalise(validationResult, queryStartTicks, exception:=ex)

                Finally

                    ' gather any info messages from the proc itself
                    procResult.Information = _infoMessage

                    ' remove the InfoMessage event handler if necessary
                    If (sqlCmd.Connection IsNot Nothing) Then
                        ' Detached before the connection is closed and disposed, so this
                        ' instance's handler does not stay on it.
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' process any cache expiry items
                    CacheExpiry.ExpireProcessRelatedCache()

                    ' close the db connection
                    If (conn IsNot Nothing) Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                End Try

                ' The outer Finally hides the hourglass before this result reaches the caller, and
                ' SQL and other errors have already been folded into it.
                Return procResult

            Finally

                ' hide the hourglass
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As System.Object, e As SqlClient.SqlInfoMessageEventArgs)

            ' Each message becomes its own line, in the order the server raises them.
            _infoMessage.AppendLine(e.Message)

        End Sub

#End Region

    End Class

End Namespace
