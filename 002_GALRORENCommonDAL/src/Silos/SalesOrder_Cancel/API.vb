Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrder_Cancel

''' <summary>
''' Cancels a sales order through usp_ProcessSalesOrder_Cancel.
''' </summary>
Public Class API
    ''' <summary>
    ''' These credentials are kept per instance and used to open a fresh connection on each Execute.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' A new builder is made per Execute. Proc_InfoMessage appends to it, and it becomes the
    ''' result's Information.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrder_Cancel"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' The match requires exactly one item, so duplicated IDs yield False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Cancels the sales order SalesOrderID.
    ''' </summary>
    Public Function Execute(Optional SalesOrderID As Integer? = Nothing) As ProcResult
        Dim cacheSW As Long
        Dim callStack As String = Nothing

        Dim args = New List(Of SqlParameter)

        ' The timestamp is set before anything can fail, so failed calls still update it.
        APSV.LastActivityDateTime = Date.Now

        Try
            args.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

            Dim r As New ProcResult With {.ProcName = "usp_ProcessSalesOrder_Cancel",
                                          .RootName = "SalesOrder_Cancel",
                                          .Parameters = args,
                                          .ProcType = Enums.ProcType.PROCESS}

            ' The call is skipped when no handler is set. It is paired with the hide in the outer
            ' Finally, which runs on every path.
            APSV.ShowDALHourGlass?.Invoke

            Dim conn As New Framework.Connection
            ' These ticks mark the start time that Finalise uses to time the call.
            cacheSW = Date.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Dim comm As New SqlCommand
            Try
                ' OpenConn signals failure through its return value. Throwing converts that into
                ' an error that Finalise records on the result.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                comm.Connection = conn.Conn
                comm.CommandType = CommandType.StoredProcedure
                comm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrder_Cancel)
                comm.CommandText = r.ProcName
                comm.Parameters.AddRange(args.ToArray)

                ' The handler must be attached before ExecuteNonQuery to catch messages from the
                ' procedure. It is removed in Finally.
                AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                comm.ExecuteNonQuery()

                ' This runs only outside the web host, after the procedure ran without throwing.
                If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16323)

                r.Finalise(callStack, cacheSW)
            Catch sqlex As SqlException
                ' Nothing is rethrown; callers learn of failure only from the returned ProcResult.
                r.Finalise(callStack, cacheSW, , , sqlex)
            Catch ex As Exception
                r.Finalise(callStack, cacheSW, , ex)
            Finally
                r.Information = _infoMessage
                If comm.Connection IsNot Nothing Then RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Process-related cache is expired in Finally, on success and on failure alike,
                ' before the connection closes.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return r

        Finally
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
