' Runs the stored procedure usp_ProcessSalesOrderLine_ApproveDispatch for a sales order line, a
' dispatch order and an undo flag, and returns a ProcResult describing the outcome. Execute builds
' the parameters, opens a connection with the credentials given to the constructor, and executes
' the procedure. While it runs, Proc_InfoMessage collects server messages into the shared
' _infoMessage buffer. Success, SQL errors and other errors each go through Finalise. Afterwards
' Execute expires process-related cache and closes the connection.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Newtonsoft.Json
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.SalesOrderLine_ApproveDispatch

  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder
#Region "Cache"
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ApproveDispatch"
    ''' <summary>
    ''' Counts cached items with this id and is True only when exactly one matches, so both zero and
    ''' duplicate entries give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Dim result As Integer = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
        Return result = 1
      End Get
    End Property
#End Region

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional SalesOrderLineID As Integer? = Nothing, Optional DispatchOrderID As Integer? = Nothing, Optional Undo As Boolean = False) As ProcResult

      Dim params As New List(Of SqlParameter)
      ' listID is never assigned here, so every Finalise call receives Nothing.
      Dim listID As String = Nothing
      APSV.LastActivityDateTime = DateTime.Now

      Try
        params.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
        params.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
        params.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

        Dim result As New ProcResult With {
          .ProcName = "usp_ProcessSalesOrderLine_ApproveDispatch",
          .RootName = "SalesOrderLine_ApproveDispatch",
          .Parameters = params,
          .ProcType = ProcType.PROCESS
        }

        APSV.ShowDALHourGlass?.Invoke()
        Dim sqlConnection As New Connection
        Dim sqlCommand As New SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks
        ' The buffer is recreated on each execution before the handler is attached, so the result
        ' carries messages from this run.
        _infoMessage = New Text.StringBuilder
        Try

          If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(sqlConnection.ConnectionError)
          End If

          sqlCommand.Connection = sqlConnection.Conn
          sqlCommand.CommandType = CommandType.StoredProcedure
          sqlCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_ApproveDispatch)
          sqlCommand.CommandText = result.ProcName
          sqlCommand.Parameters.AddRange(params.ToArray)
          ' The handler is attached before ExecuteNonQuery so messages raised during the procedure
          ' are captured, and it is detached in the Finally block.
          AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

          sqlCommand.ExecuteNonQuery()

          ' The web cache expiry is saved only when not running as web.
          If Not APSV.IsWeb Then
            APSV.DataLayer.DBWebCacheExpiry.Save(16393)
          End If
          ' startTicks is recorded before the connection opens and is passed to Finalise on every
          ' path.
          result.Finalise(listID, startTicks)

        Catch sqlError As SqlException
          result.Finalise(listID, startTicks, sqlException:=sqlError)
        Catch anything As Exception
          result.Finalise(listID, startTicks, exception:=anything)
        Finally
          ' Information is assigned whether the call succeeded or failed.
          result.Information = _infoMessage
          If sqlCommand.Connection IsNot Nothing Then
            RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          CacheExpiry.ExpireProcessRelatedCache()
          If sqlConnection IsNot Nothing Then sqlConnection.CloseConn()
          sqlConnection.Dispose()
        End Try

        Return result
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
