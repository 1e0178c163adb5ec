Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.EventLog_Notes

''' <summary>
''' Saves the notes text of one event log entry through usp_System_SaveEventLog_Notes.
''' </summary>
Public Class API
    ''' <summary>
    ''' Credentials for the connection opened on every save.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "EventLog_Notes"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' False for an unknown ID and also when two items share the ID.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Writes Notes to the event log entry EventLogID.
    ''' </summary>
    Public Function Save(EventLogID As Integer?, Notes As String) As ProcResult
        ' Set just before the connection is opened, so parameter building is not part of the
        ' timing.
        Dim cacheSW As Long
        Dim callStack As String = Nothing

        Dim args = New List(Of SqlParameter)

        APSV.LastActivityDateTime = Date.Now

        Try
            ' Both values go to the procedure exactly as given, Nothing included.
            args.Add(Helpers.ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.Input, EventLogID))
            args.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))

            ' The same args list is stored on the result and added to the command.
            Dim r As New ProcResult With {.ProcName = "usp_System_SaveEventLog_Notes",
                                          .RootName = "EventLog_Notes",
                                          .Parameters = args,
                                          .ProcType = Enums.ProcType.SAVE}

            ' Shown before the connection opens; the outer Finally hides it on every path.
            APSV.ShowDALHourGlass?.Invoke

            Dim conn As New Framework.Connection
            cacheSW = Date.Now.Ticks
            Dim comm As New SqlCommand
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                comm.Connection = conn.Conn
                comm.CommandType = CommandType.StoredProcedure
                ' Looked up on every save, because no cache item holds a timeout here.
                comm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_System_SaveEventLog_Notes)
                comm.CommandText = r.ProcName
                comm.Parameters.AddRange(args.ToArray)

                ' No result rows are read. Only completion or an exception matters.
                comm.ExecuteNonQuery()

                ' Runs only after ExecuteNonQuery succeeds and only outside the web host; it
                ' passes a fixed value to DBWebCacheExpiry.Save.
                If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16120)

                ' Errors are recorded on r by Finalise and not rethrown, so callers must check the
                ' returned ProcResult.
                r.Finalise(callStack, cacheSW)
            Catch sqlex As SqlException
                r.Finalise(callStack, cacheSW, , , sqlex)
            Catch ex As Exception
                r.Finalise(callStack, cacheSW, , ex)
            Finally
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            ' Returned on both success and failure.
            Return r

        Finally
            ' Also runs if building the parameters throws; that exception is not caught and
            ' reaches the caller.
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function

End Class
End Namespace
