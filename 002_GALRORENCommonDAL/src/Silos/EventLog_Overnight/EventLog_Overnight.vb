' Runs the overnight event-log processing stored procedure, which takes no parameters, and returns
' a ProcResult describing the run. Execute opens a Connection with the constructor's credentials
' and hooks Proc_InfoMessage so server messages gather in _infoMessage. It then executes the
' procedure and copies those messages into the result whether or not it succeeded. After every
' attempt it clears the cache list held by DataLayer.DBScheduleJob, and the hourglass hooks
' bracket the whole call.
#Region "Imports"

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants

#End Region

Namespace Silos.EventLog_Overnight

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As Text.StringBuilder
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "EventLog_Overnight"

        ''' <summary>
        ''' True only when exactly one item in CacheItemList carries the given id; no match and
        ''' duplicate matches both give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Execute](Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As ProcResult

            'creating instances and fill with defaults
            Dim ProcParams As New List(Of SqlParameter)
            Dim DataCacheID As String = Nothing
            Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
            Try
                Dim pr As New ProcResult() With {.ProcName = "usp_System_ProcessEventLog_Overnight", .RootName = "EventLog_Overnight", .Parameters = ProcParams, .ProcType = Constants.Enums.ProcType.PROCESS}
                'open database connection and run the procedure
                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim sqlComm As New SqlCommand
                Dim StartTicks As Long = DateTime.Now.Ticks
                _infoMessage = New Text.StringBuilder
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    Else
                        With sqlComm
                            .Connection = conn.Conn
                            .CommandType = CommandType.StoredProcedure
                            ' An explicit override wins: for example, OverrideQueryTimeout = 600
                            ' gives a 600-second timeout no matter what GetQueryTimeout returns
                            ' for this procedure.
                            .CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.Value, Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessEventLog_Overnight))
                            .CommandText = pr.ProcName
                            .Parameters.AddRange(ProcParams.ToArray)
                            ' Attached just before execution so that PRINT and other informational
                            ' messages raised by the procedure are appended to _infoMessage.
                            AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
                            .ExecuteNonQuery()
                        End With
                        pr.Finalise(DataCacheID, StartTicks)
                    End If
                Catch sEx As SqlException
                    ' SQL errors and other exceptions go to different argument positions of
                    ' Finalise, so the result can tell them apart, and neither is rethrown to the
                    ' caller.
                    pr.Finalise(DataCacheID, StartTicks, Nothing, Nothing, sEx)
                Catch ex As Exception
                    pr.Finalise(DataCacheID, StartTicks, Nothing, ex)
                Finally
                    ' Runs on both success and failure, so the result carries any server messages
                    ' gathered up to the point of an error.
                    pr.Information = _infoMessage
                    If sqlComm.Connection IsNot Nothing Then
                        RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    Silos.EventLog_Overnight.CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try
                Return pr
            Finally
                ' The outer Finally hides the hourglass even when the inner block returns or
                ' throws.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class


    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()
            Common.Helpers.APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
        End Sub
    End Class

End Namespace
