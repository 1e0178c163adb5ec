' Runs one processing stored procedure for an optional sales order and returns a ProcResult with
' its outcome, timing and any server messages. Execute shows the busy indicator, opens a
' connection and listens for info messages while the command runs. It then finalises the result
' with any error instead of throwing it. Its cleanup detaches the listener, expires
' process-related cache and closes the connection, and the outer block hides the indicator.
' CacheItemList and CacheExists let a health check look up cached items by ID.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrder_TriageConsignmentReportSent
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder
    'cache
    Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrder_TriageConsignmentReportSent"

#Region "Constructor"
    
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Execute"

    ''' <summary>
    ''' When SalesOrderID is left as Nothing, the parameter is still added, carrying no value.
    ''' </summary>
    Public Function Execute(Optional SalesOrderID As Integer? = Nothing) As ProcResult
        Dim sqlParameters As New List(Of SqlParameter)
        Dim p As ProcResult
        Dim notes As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now()
        Try
            'add sql parameters
            sqlParameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            p = New ProcResult With {
                .ProcName = "usp_ProcessSalesOrder_TriageConsignmentReportSent",
                .RootName = "SalesOrder_TriageConsignmentReportSent",
                .Parameters = sqlParameters,
                .ProcType = Constants.Enums.ProcType.PROCESS
            }
            APSV.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection 'will spin up transaction as necessary
            Dim cmd As New SqlCommand
            ' Start time in ticks, passed to Finalise for every outcome.
            Dim t As Long = DateTime.Now.Ticks
            ' Rebuilt on every call, so the result holds only this call's messages.
            _infoMessage = New StringBuilder
            Try
                'open conn
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                End If
                'set up command
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_TriageConsignmentReportSent)
                cmd.CommandText = p.ProcName
                cmd.Parameters.AddRange(sqlParameters.ToArray)
                    'execute query
                    ' Server messages are collected into _infoMessage during the call and returned
                    ' in p.Information.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(16656)
                End If
                ' No exception is passed on success. The catches below pass SqlException and other
                ' exceptions in separate argument positions, so failures after p is built are
                ' reported through p rather than thrown.
                p.Finalise(notes, t, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                p.Finalise(notes, t, Nothing, Nothing, ex, False)
            Catch ex As Exception
                p.Finalise(notes, t, Nothing, ex, Nothing, False)
            Finally
                ' Runs on success and on failure, so messages logged before an error still reach
                ' the caller.
                p.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Cache is expired whether or not the procedure succeeded.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
        Return p
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

#Region "Healthcheck Cache Details"

    ''' <summary>
    ''' As the default property, it lets an API instance be indexed by ID. It is true only when
    ''' exactly one cached item has that ID, so both none and duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

#End Region

End Class
End Namespace
