' Runs the stored procedure usp_ProcessSalesOrderLine_RepatSuggestedOwnerEmailSent for an optional
' sales order line and returns the outcome as a ProcResult. Execute builds the single parameter
' and opens a connection with the credentials given to the constructor. It then runs the procedure
' and gathers any server info messages through Proc_InfoMessage into a buffer attached to the
' result. Exceptions are recorded through Finalise rather than rethrown. Cleanup always expires
' process-related cache and closes the connection.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_RepatSuggestedOwnerEmailSent
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Recreated at the start of each Execute call and filled by Proc_InfoMessage, so it holds only
    ''' the messages from the most recent call.
    ''' </summary>
    Private _infoMessage As StringBuilder


#Region "Module Operations"
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()
    Friend Property CacheName As String = "SalesOrderLine_RepatSuggestedOwnerEmailSent"
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' Returns True only when exactly one cached item has this ID, so both zero matches and
            ' duplicates give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

    Public Function Execute _
    ( _
        Optional SalesOrderLineID As Integer? = Nothing _
    ) As ProcResult
        Dim spCmdParams As New List(Of SqlParameter)()
        Dim Errs As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now
        Try
            ' The parameter is added even when SalesOrderLineID is Nothing, so the procedure
            ' always receives it.
            spCmdParams.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

            Dim ProcRes As ProcResult
            ProcRes = New ProcResult()
            With ProcRes
                .ProcName = "usp_ProcessSalesOrderLine_RepatSuggestedOwnerEmailSent"
                .RootName = "SalesOrderLine_RepatSuggestedOwnerEmailSent"
                .Parameters = spCmdParams
                .ProcType = Constants.Enums.ProcType.PROCESS
            End With

            APSV.ShowDALHourGlass?.Invoke()

            Dim Conn As New GALROREN.Common.DAL.Framework.Connection
            Dim spCmd As SqlCommand = New SqlCommand
            Dim DBExecutionStartTime As Long = System.DateTime.Now.Ticks
            _infoMessage = New StringBuilder
            Try
                ' A failed open throws with the connection's error text, which the general Catch
                ' below records in the result.
                If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

                With spCmd
                    .Connection = Conn.Conn
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_RepatSuggestedOwnerEmailSent)
                    .CommandText = ProcRes.ProcName
                    .Parameters.AddRange(spCmdParams.ToArray)
                End With

                ' Attached before execution so informational messages raised during the call are
                ' captured, and removed in Finally so the handler does not stay on the connection.
                AddHandler spCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                spCmd.ExecuteNonQuery()

                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20371)

                ProcRes.Finalise(Errs, DBExecutionStartTime)

            Catch SqlEx As SqlException
                ' SQL errors and other exceptions go into different Finalise arguments, so the
                ' result can tell them apart.
                ProcRes.Finalise(Errs, DBExecutionStartTime, , , SqlEx)
            Catch ex As Exception
                ProcRes.Finalise(Errs, DBExecutionStartTime, , ex, , )
            Finally
                ' Set in Finally so info messages are returned on failure as well as on success.
                ProcRes.Information = _infoMessage
                If spCmd.Connection IsNot Nothing Then
                    RemoveHandler spCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                Call CacheExpiry.ExpireProcessRelatedCache()
                If Conn IsNot Nothing Then Conn.CloseConn()
                Call Conn.Dispose()
            End Try
            Return ProcRes
        Finally
            ' The outer Finally hides the hourglass even if building the parameters or the result
            ' throws.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace
