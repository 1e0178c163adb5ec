' Runs the process stored procedure that checks in a sales order line photo, and returns a
' ProcResult rather than cached data. Execute builds four parameters, opens a connection and runs
' the procedure with ExecuteNonQuery. Proc_InfoMessage collects server messages into a builder
' that is copied onto the result. Execute then reads the SalesOrderLineID output back into
' ReturnValue. Outside the web application it also records a web cache expiry, and after every run
' it expires process-related cache.
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_CheckInPhoto

  Public Class API

    ''' <summary>
    ''' Holds the server messages for one Execute call; it is replaced with a new builder at the
    ''' start of each call, so earlier runs do not carry over.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_CheckInPhoto"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached item has the id; no match and duplicate ids both give
    ''' False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function Execute(Optional FileRefID As Integer? = Nothing, Optional SalesOrderLineID As Integer? = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional StockLayerStockLocationName As String = Nothing) As GALROREN.Common.DAL.Framework.ProcResult

      '***************************************************************************************************************
      'Description: Helper Proc for usp_ProcessSalesOrderLine_CheckInEditor - Used by CheckInCapture as Check In Editor needs different details to check in multiple photos. . Deleted existing Stock Record.
      'Parameters : -
      'Notes      : -
      '***************************************************************************************************************

      Dim parameters As New List(Of SqlParameter)
      ' Stays Nothing here because no user lookup happens in this method, so every Finalise call
      ' receives Nothing for the user.
      Dim userName As String = Nothing
      APSV.LastActivityDateTime = DateTime.Now

      Try
        ' The same list goes to the command and to result.Parameters, so the result records the
        ' values that were actually sent.
        parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("FileRefID", Data.SqlDbType.Int, Data.ParameterDirection.Input, FileRefID))
        ' InputOutput lets the procedure send an ID back, which is read into ReturnValue after
        ' execution; DBNull becomes Nothing.
        parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, SalesOrderLineID))
        parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, StockCageStockLocationName))
        parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockLayerStockLocationName", Data.SqlDbType.VarChar, Data.ParameterDirection.Input, StockLayerStockLocationName))

        Dim result As New GALROREN.Common.DAL.Framework.ProcResult With {
          .ProcName = "usp_ProcessSalesOrderLine_CheckInPhoto",
          .RootName = "SalesOrderLine_CheckInPhoto",
          .Parameters = parameters,
          .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS
        }

        APSV.ShowDALHourGlass?.Invoke()

        'Declare Objects
        Dim dbConnection As New GALROREN.Common.DAL.Framework.Connection
        Dim sqlCommand As New SqlCommand
        Dim procStarted As Long = DateTime.Now.Ticks

        _infoMessage = New StringBuilder
        Try

          'Get SQL Connection
          Dim connectionOk As Boolean = dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          ' A failed open is turned into an exception so that the general Catch records
          ' ConnectionError through Finalise and Finally still runs cleanup.
          If Not connectionOk Then
            Throw New Exception(dbConnection.ConnectionError)
          End If

          'Setup Stored Proc and Parameters
          sqlCommand.Connection = dbConnection.Conn
          sqlCommand.CommandType = CommandType.StoredProcedure
          ' The timeout is looked up per procedure from the data layer instead of using the
          ' command default.
          sqlCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_CheckInPhoto)
          sqlCommand.CommandText = result.ProcName
          sqlCommand.Parameters.AddRange(parameters.ToArray)

          'Listen for Proc Information & Warning Messages (e.g. SQL Print Statements, Severity <= 10 errors)
          ' The handler is attached to the connection, so it must be removed in Finally. PRINT
          ' output and severity 10 or lower messages arrive here instead of raising errors.
          AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

          'Execute Stored Proc
          sqlCommand.ExecuteNonQuery()

          'Output Parameters
          If sqlCommand.Parameters("@SalesOrderLineID").Value Is DBNull.Value Then result.ReturnValue = Nothing Else result.ReturnValue = sqlCommand.Parameters("@SalesOrderLineID").Value

          'Expire Web Cache
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(19123)

          ' Each path (success, SqlException, other exception) calls Finalise with procStarted, so
          ' the result is completed before it is returned.
          result.Finalise(userName, procStarted)

        Catch ex As SqlException
          result.Finalise(userName, procStarted, sqlException:=ex)
        Catch ex As Exception
          result.Finalise(userName, procStarted, exception:=ex)
        Finally
          ' Assigned in Finally so that messages printed before a failure are still returned with
          ' the error.
          result.Information = _infoMessage
          ' Connection is Nothing when the open failed, because it is only assigned after a
          ' successful open.
          If sqlCommand.Connection IsNot Nothing Then
            RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Process-related cache is expired whether the procedure succeeded or failed.
          GALROREN.Common.DAL.Framework.CacheExpiry.ExpireProcessRelatedCache()
          dbConnection?.CloseConn()
          dbConnection.Dispose()
        End Try

        Return result

      Finally
        ' The outer Finally hides the hourglass even if parameter building or cleanup throws.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

      ' Each message is appended on its own line, in the order the server sent them.
      _infoMessage.AppendLine(e.Message)

    End Sub

  End Class

End Namespace
