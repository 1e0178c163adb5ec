' Runs the overnight processing stored procedure on the database named by the supplied credentials
' and returns a ProcResult carrying timing, errors and any server info messages. Execute opens a
' connection, picks a timeout, attaches Proc_InfoMessage so messages raised during the call
' collect in _infoMessage, then finalises the result. Cleanup detaches the handler, expires
' process-related cache, closes the connection and hides the hourglass, whether the call succeeded
' or not.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers
Imports System.Text
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.Overnight
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Overnight"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has the id, so both zero and duplicate matches
                ' give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult
            Dim procParams = New List(Of SqlParameter)
            Dim result As ProcResult
            Dim errorMessage As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                result = New ProcResult() With {.ProcName = "usp_System_ProcessOvernight", .RootName = "Overnight", .Parameters = procParams, .ProcType = ProcType.PROCESS}
                APSV.ShowDALHourGlass?.Invoke()
                Dim dbConn As Framework.Connection = New Framework.Connection
                Dim cmdProc As SqlCommand = New SqlCommand
                Dim sTicks As Long = DateTime.Now.Ticks
                ' A new builder per call, so messages from an earlier run do not carry into this
                ' result.
                _infoMessage = New StringBuilder
                Try
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConn.ConnectionError)
                    End If
                    cmdProc.Connection = dbConn.Conn
                    cmdProc.CommandType = CommandType.StoredProcedure
                    ' A caller-supplied timeout wins, and otherwise the configured timeout for
                    ' this procedure is used.
                    cmdProc.CommandTimeout = If(OverrideQueryTimeout Is Nothing, APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessOvernight), OverrideQueryTimeout)
                    cmdProc.CommandText = result.ProcName
                    cmdProc.Parameters.AddRange(procParams.ToArray)
                    ' Attached before ExecuteNonQuery so that messages the procedure prints while
                    ' it runs are captured.
                    AddHandler cmdProc.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmdProc.ExecuteNonQuery()
                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(20215)
                    End If
                    ' Success and failure both go through Finalise, and a SqlException is passed
                    ' in a different argument slot from other exceptions.
                    result.Finalise(errorMessage, sTicks)
                Catch ex As SqlException
                    result.Finalise(errorMessage, sTicks, , , ex)
                Catch ex As Exception
                    result.Finalise(errorMessage, sTicks, , ex)
                Finally
                    ' Set inside Finally, so messages gathered before a failure are still
                    ' returned.
                    result.Information = _infoMessage
                    If cmdProc.Connection IsNot Nothing Then
                        RemoveHandler cmdProc.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    dbConn?.CloseConn()
                    dbConn.Dispose()
                End Try
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
            Return result
        End Function


        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
