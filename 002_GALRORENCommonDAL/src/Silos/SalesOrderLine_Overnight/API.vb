Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_Overnight

''' <summary>
''' Runs the overnight sales order line work through usp_ProcessSalesOrderLine_Overnight.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Collects the server's info messages for one Execute. It is replaced with a new builder at
    ''' the start of each call and handed to the result in Finally.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
    ''' <summary>
    ''' Typed to the base framework CacheItem. CacheExists counts IDs in it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_Overnight"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Runs the procedure; OverrideQueryTimeout, when given, replaces the stored query timeout.
    ''' </summary>
    Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult
        Dim cacheSW As Long
        Dim callStack As String = Nothing

        ' The procedure is sent no parameters, and the same empty list is recorded on the result.
        Dim args = New List(Of SqlParameter)

        APSV.LastActivityDateTime = Date.Now

        Try

            Dim r As New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_Overnight",
                                          .RootName = "SalesOrderLine_Overnight",
                                          .Parameters = args,
                                          .ProcType = Enums.ProcType.PROCESS}

            ' Hidden again by the outer Finally on every path.
            APSV.ShowDALHourGlass?.Invoke

            Dim conn As New Framework.Connection
            cacheSW = Date.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Dim comm As New SqlCommand
            Try
                ' A failed open becomes an exception, so the catch blocks below record the
                ' connection error on the result.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                comm.Connection = conn.Conn
                comm.CommandType = CommandType.StoredProcedure
                ' Execute(600) runs with a 600-second timeout. With no argument, the stored
                ' timeout for this procedure is read from APSV.DataLayer.
                comm.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.GetValueOrDefault(), APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_Overnight))
                comm.CommandText = r.ProcName
                comm.Parameters.AddRange(args.ToArray)

                ' Attached before execution so that every message the server sends on this
                ' connection while the procedure runs lands in _infoMessage.
                AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                comm.ExecuteNonQuery()

                ' Runs only after ExecuteNonQuery has returned without error, and only when
                ' APSV.IsWeb is False.
                If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(17965)

                r.Finalise(callStack, cacheSW)
            Catch sqlex As SqlException
                r.Finalise(callStack, cacheSW, , , sqlex)
            Catch ex As Exception
                r.Finalise(callStack, cacheSW, , ex)
            Finally
                ' Runs on success and failure alike: the collected messages go on the result, the
                ' handler is detached, process-related cache is expired, and the connection is
                ' closed and disposed.
                r.Information = _infoMessage
                If comm.Connection IsNot Nothing Then RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            ' Exceptions from the procedure are caught above, so this result is returned after
            ' failures too.
            Return r

        Finally
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function

    ''' <summary>
    ''' Called by the connection for each info message and appends each message on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
