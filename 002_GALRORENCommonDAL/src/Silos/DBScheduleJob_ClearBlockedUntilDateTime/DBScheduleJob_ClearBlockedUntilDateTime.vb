' Runs the stored procedure that clears a schedule job's blocked-until time and reports the
' outcome as a ProcResult. Execute opens a connection, runs the procedure with the optional JobID,
' and gathers any server info messages into the result through Proc_InfoMessage. Its Finally then
' detaches the handler, drops every cached DBScheduleJob item via CacheExpiry and closes the
' connection. The cache is therefore cleared whether the call succeeded or failed.
Imports GALROREN.Common.Domain.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data
Namespace Silos.DBScheduleJob_ClearBlockedUntilDateTime

    Public Class API
        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)

        Friend Property CacheName As String = "DBScheduleJob_ClearBlockedUntilDateTime"

        ''' <summary>
        ''' True only when exactly one cached item has this id; both none and duplicates give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional ByVal JobID As Integer? = Nothing) As Framework.ProcResult
            Dim _parameters As New List(Of SqlClient.SqlParameter)
            Dim _procError As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            ' This outer Finally pairs with the hourglass shown below, so the hourglass is hidden
            ' on every exit, including exceptions.
            Try
                ' Parameters
                _parameters.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

                ' Execute the Proc
                Dim _result = New Framework.ProcResult With {.ProcName = "usp_System_ProcessDBScheduleJob_ClearBlockedUntilDateTime", .RootName = "DBScheduleJob_ClearBlockedUntilDateTime", .Parameters = _parameters, .ProcType = Constants.Enums.ProcType.PROCESS}
                APSV.ShowDALHourGlass?.Invoke()
                Dim DBAccess As New Framework.Connection
                Dim DBProcCmd As New SqlClient.SqlCommand
                Dim _startTicks = DateTime.Now.Ticks
                ' A fresh builder per call; the handler attached below appends to whichever
                ' builder this field holds at that moment.
                _infoMessage = New Text.StringBuilder
                Try
                    ' A failed open becomes a plain Exception, so it reaches the general Catch and
                    ' goes to Finalise in the non-SQL exception slot.
                    If Not DBAccess.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(DBAccess.ConnectionError)
                    End If
                    DBProcCmd.Connection = DBAccess.Conn
                    DBProcCmd.CommandType = CommandType.StoredProcedure
                    DBProcCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessDBScheduleJob_ClearBlockedUntilDateTime)
                    DBProcCmd.CommandText = _result.ProcName
                    DBProcCmd.Parameters.AddRange(_parameters.ToArray)
                    ' Attached before ExecuteNonQuery so that messages raised during the run, such
                    ' as PRINT output, are captured.
                    AddHandler DBProcCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    DBProcCmd.ExecuteNonQuery()
                    _result.Finalise(_procError, _startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    _result.Finalise(_procError, _startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    _result.Finalise(_procError, _startTicks, Nothing, ex, Nothing, False)
                Finally
                    _result.Information = _infoMessage
                    If (DBProcCmd.Connection IsNot Nothing) Then RemoveHandler DBProcCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Runs in Finally, after the procedure may have changed job rows, so stale
                    ' DBScheduleJob entries are dropped even when the call failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If DBAccess IsNot Nothing Then DBAccess.CloseConn()
                    DBAccess.Dispose()
                    DBProcCmd.Dispose()
                End Try
                Return _result
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the whole DBScheduleJob cache list rather than only the entries for one JobID.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
