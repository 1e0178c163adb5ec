' Runs the overnight error-log processing stored procedure, which takes no parameters, and reports
' the outcome as a Framework.ProcResult instead of throwing. Execute opens a connection and
' listens for server info messages while the procedure runs, collecting them into _infoMessage. It
' passes any exception to result.Finalise, then clears the cached lists of the related error-log
' silos through CacheExpiry so that their next reads go back to the database. The hourglass
' callbacks surround the whole call.
Imports System.Data
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ErrorLog_Overnight

    Public Class API
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Reset at the start of each Execute and appended to by Proc_InfoMessage while the
        ''' procedure runs; it becomes result.Information.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
        Friend Property CacheName As String = "ErrorLog_Overnight"

        ''' <summary>
        ''' Default indexed property; it is True only when exactly one cached item has the ID, so
        ''' zero matches or duplicates both give False.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As Framework.ProcResult
            Dim sqlParams As New List(Of SqlClient.SqlParameter)
            Dim cacheRefreshSchedule As String = Nothing

            ' Stamped before any work, so the activity time is recorded even if the call later
            ' fails.
            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' Created before the inner Try so that every failure path can record its exception
                ' on the same result.
                Dim result As New Framework.ProcResult With {
                    .ProcName = "usp_System_ProcessErrorLog_Overnight",
                    .RootName = "ErrorLog_Overnight",
                    .Parameters = sqlParams,
                    .ProcType = Enums.ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()

                ' Invoke the proc...
                Dim conn As New Framework.Connection
                Dim sqlComm As New SqlClient.SqlCommand
                ' Start ticks that Finalise uses to measure execution time.
                Dim execStartTickCount As Long = Date.Now.Ticks
                _infoMessage = New Text.StringBuilder
                Try
                    ' A failed open becomes an ordinary Exception carrying the connection's error
                    ' text, and the general Catch below records it.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    With sqlComm
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.Value, APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_System_ProcessErrorLog_Overnight)) 'If OverrideQueryTimeout is Nothing then retrieve the timeout from properties else supply it to the sql command object
                        .CommandText = result.ProcName
                        .Parameters.AddRange(sqlParams.ToArray)
                        ' Attached before ExecuteNonQuery so that messages raised during the
                        ' procedure reach _infoMessage.
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
                        .ExecuteNonQuery()
                    End With
                    result.Finalise(cacheRefreshSchedule, execStartTickCount, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    ' SQL errors go in a different Finalise argument slot from other exceptions;
                    ' neither is rethrown, so callers must check the returned result.
                    result.Finalise(cacheRefreshSchedule, execStartTickCount, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(cacheRefreshSchedule, execStartTickCount, Nothing, ex, Nothing, False)
                Finally
                    result.Information = _infoMessage
                    If sqlComm.Connection IsNot Nothing Then
                        RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs in Finally, so the dependent caches are cleared even when the procedure
                    ' fails.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try
                Return result

            Finally

                ' Placed in the outer Finally so the hourglass is hidden even if building the
                ' result throws.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the cached item lists of five other silos on the shared data layer; this silo's
        ''' own CacheItemList is not touched.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            APSV.DataLayer.ErrorLog.CacheItemList.Clear()
            APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
            APSV.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()

            APSV.DataLayer.ErrorLog_Summary.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
