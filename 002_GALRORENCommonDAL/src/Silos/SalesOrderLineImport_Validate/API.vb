' Runs the usp_ProcessSalesOrderLineImport_Validate stored procedure for one sales order and
' returns a ProcResult with the outcome. Execute opens a connection from the stored credentials
' and attaches Proc_InfoMessage so that server messages build up in _infoMessage. It then runs the
' procedure, recording any exception in the result rather than throwing it. Unlike the delete
' silos it saves no web cache expiry entry, and its CacheExpiry call clears nothing.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Exceptions
Imports GALROREN.Common.Helpers


Namespace Silos.SalesOrderLineImport_Validate


Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' Default property, read as api(id). It is True only when exactly one cached item has the ID;
    ''' a missing ID or a duplicate gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "SalesOrderLineImport_Validate"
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
                .ProcName = "usp_ProcessSalesOrderLineImport_Validate",
                .RootName = "SalesOrderLineImport_Validate",
                .Parameters = oParameters,
                .ProcType = Enums.ProcType.PROCESS
            }
            APSV.ShowDALHourGlass?.Invoke()
            Dim oConnection As Connection = New Connection
            Dim oCommand As SqlCommand = New SqlCommand
            st = Date.Now.Ticks
            ' Recreated on each call so Information holds only this run's server messages.
            _infoMessage = New Text.StringBuilder
            Try
                ' A failed open throws here so that the generic Catch stores the ConnectionError
                ' text in the result.
                If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(oConnection.ConnectionError)
                End If
                oCommand.Connection = oConnection.Conn
                oCommand.CommandType = CommandType.StoredProcedure
                oCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLineImport_Validate)
                oCommand.CommandText = result.ProcName
                oCommand.Parameters.AddRange(oParameters.ToArray)
                AddHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                oCommand.ExecuteNonQuery()
                ' No DBWebCacheExpiry save follows here, unlike in the delete procedures.
                result.Finalise(mc, st, Nothing, Nothing, Nothing, False)
            Catch sqlEx As SqlException
                result.Finalise(mc, st, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                ' Any non-SQL failure, such as the failed-open exception above, lands in the
                ' general exception slot.
                result.Finalise(mc, st, Nothing, ex, Nothing, False)
            Finally
                result.Information = _infoMessage
                If oCommand.Connection IsNot Nothing Then
                    RemoveHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Still called in Finally, though this silo's expiry routine clears nothing.
                CacheExpiry.ExpireProcessRelatedCache()
                If Not (oConnection Is Nothing) Then
                    oConnection.CloseConn()
                End If
                oConnection.Dispose()
            End Try
            Return result
        Finally
            ' Hides the hourglass even when the inner Finally throws.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class

End Namespace
