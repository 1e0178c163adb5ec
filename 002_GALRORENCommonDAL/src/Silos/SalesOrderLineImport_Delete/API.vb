' Runs the usp_ProcessSalesOrderLineImport_Delete stored procedure for one sales order and returns
' a ProcResult describing the outcome. Execute opens a connection with the credentials given to
' the constructor. It attaches Proc_InfoMessage so that server messages collect in _infoMessage,
' then runs the procedure. Any exception is folded into the result rather than thrown. Whatever
' happens, the collected messages are copied onto the result, CacheExpiry clears the related sales
' order caches, and the connection is closed.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Exceptions
Imports GALROREN.Common.Helpers


Namespace Silos.SalesOrderLineImport_Delete


Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' Default property, so api(id) can be written. It is True only when exactly one cached item
    ''' has that ID, so a missing ID or a duplicated one both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "SalesOrderLineImport_Delete"
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional SalesOrderID As Integer? = Nothing) As ProcResult
        Dim oParameters As New List(Of SqlParameter)
        Dim mc As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            Dim result As ProcResult = Nothing
            Dim st As Long
            oParameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            result = New ProcResult() With {
                .ProcName = "usp_ProcessSalesOrderLineImport_Delete",
                .RootName = "SalesOrderLineImport_Delete",
                .Parameters = oParameters,
                .ProcType = Enums.ProcType.PROCESS
            }
            APSV.ShowDALHourGlass?.Invoke()
            Dim oConnection As Connection = New Connection
            Dim oCommand As SqlCommand = New SqlCommand
            st = Date.Now.Ticks
            ' Reset on each call, so Information carries only the messages from this run.
            _infoMessage = New Text.StringBuilder
            Try
                ' A failed open is turned into an exception so that the generic Catch records the
                ' ConnectionError text in the result.
                If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(oConnection.ConnectionError)
                End If
                oCommand.Connection = oConnection.Conn
                oCommand.CommandType = CommandType.StoredProcedure
                oCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLineImport_Delete)
                oCommand.CommandText = result.ProcName
                oCommand.Parameters.AddRange(oParameters.ToArray)
                AddHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                oCommand.ExecuteNonQuery()
                ' Reached only after the procedure completes without error, and skipped when
                ' APSV.IsWeb is True.
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(16464)
                End If
                ' The SqlException and general exception slots are empty on success. The two
                ' catches below each fill one of them, using the start ticks taken above.
                result.Finalise(mc, st, Nothing, Nothing, Nothing, False)
            Catch sqlEx As SqlException
                result.Finalise(mc, st, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(mc, st, Nothing, ex, Nothing, False)
            Finally
                result.Information = _infoMessage
                If oCommand.Connection IsNot Nothing Then
                    RemoveHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs in Finally, so the dependent sales order caches are cleared even when the
                ' procedure failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If Not (oConnection Is Nothing) Then
                    oConnection.CloseConn()
                End If
                oConnection.Dispose()
            End Try
            Return result
        Finally
            ' The outer Finally hides the hourglass even if cleanup in the inner Finally throws.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class

End Namespace
