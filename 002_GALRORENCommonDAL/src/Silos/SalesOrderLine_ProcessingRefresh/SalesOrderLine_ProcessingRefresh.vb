' Runs the processing refresh stored procedure with no parameters and reports the outcome as a
' ProcResult instead of throwing. Execute opens its own connection, collects server info messages
' through Proc_InfoMessage while the procedure runs, and records success, a caught SqlException or
' any other error through Finalise. Whatever the outcome, it then empties the cache lists of three
' list silos through CacheExpiry, closes the connection and hides the busy indicator it showed at
' the start.
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ProcessingRefresh

    Public Class API
        ' Execute a stored procedure, does not have an associated table silo and does not store any DAL level data
#Region "API Properties"
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_ProcessingRefresh"
        ''' <summary>
        ''' True only when exactly one cached item has this ID; no match and a duplicated ID both
        ''' give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region "API Methods"
        ''' <summary>
        ''' When OverrideQueryTimeout is given it replaces the configured timeout for this
        ''' procedure. For example, 300 sets CommandTimeout to 300 seconds, while Nothing falls back
        ''' to GetQueryTimeout.
        ''' </summary>
        Public Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As GALROREN.Common.DAL.Framework.ProcResult

            Dim sqlparams As New List(Of SqlParameter)

            ' Never assigned, so Finalise receives Nothing as the return value in every branch.
            Dim returnValue As String = Nothing

            ' Update DAL time...
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try
                Dim procResult As New Framework.ProcResult With {
                    .ProcName = "usp_ProcessSalesOrderLine_ProcessingRefresh",
                    .RootName = "SalesOrderLine_ProcessingRefresh",
                    .Parameters = sqlparams,
                    .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS
                }

                ' Shown here and hidden in the outer Finally, so the indicator is cleared even if
                ' closing the connection throws.
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim lDal As New Framework.Connection
                Dim sqlCmd As New SqlCommand
                Dim lStart As Long = Date.Now.Ticks

                ' A new builder for each call, so messages from an earlier run do not carry over.
                _infoMessage = New StringBuilder()
                Try

                    ' Open a connection...
                    If Not lDal.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) Then

                        ' Turns a failed open into an exception so the general Catch records it in
                        ' the ProcResult like any other error.
                        Throw New Exception(lDal.ConnectionError)
                    End If

                    sqlCmd.Connection = lDal.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout, GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_ProcessingRefresh))
                    sqlCmd.CommandText = procResult.ProcName

                    sqlCmd.Parameters.AddRange(sqlparams.ToArray)

                    ' Attached before ExecuteNonQuery so that messages the server sends while the
                    ' procedure runs are collected.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    sqlCmd.ExecuteNonQuery()

                    procResult.Finalise(returnValue, lStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    procResult.Finalise(returnValue, lStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(returnValue, lStart, Nothing, ex, Nothing, False)
                Finally
                    ' Set in Finally so that a failed run still returns the messages that arrived
                    ' before the error.
                    procResult.Information = _infoMessage

                    If sqlCmd.Connection IsNot Nothing Then
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' =======================
                    ' Clear down cache items
                    ' =======================

                    CacheExpiry.ExpireProcessRelatedCache()

                    ' Runs after the cache clear-down, which happens on failure as well as on
                    ' success.
                    If lDal IsNot Nothing Then
                        lDal.CloseConn()
                    End If
                    lDal.Dispose()
                End Try

                Return procResult
            Finally
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Raised by the connection for each info message during the run; each message becomes one
        ''' line of procResult.Information.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
#End Region

    End Class


    Public Class CacheExpiry

        ''' <summary>
        ''' Clears down any cache that relates to the execution of this process
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Each Clear empties the whole list for that silo, not only the items this refresh
            ' affected.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReportList.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
