' Runs the usp_ProcessSalesOrderAssetType stored procedure with four input parameters and returns
' a ProcResult that records the outcome instead of throwing. The connection uses the credentials
' stored by the constructor in API.vb. While the command runs, Proc_InfoMessage appends server
' info messages to the shared _infoMessage field, which Execute recreates before each call. On
' every exit from the inner block, success or failure, the Finally calls
' CacheExpiry.ExpireProcessRelatedCache, so dependent list silos must re-query. The hourglass
' callbacks bracket the whole call.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderAssetType

  Partial Public Class API

    ''' <summary>
    ''' All four values go to the proc even when Nothing; IsSelected defaults to False, so a bit
    ''' value is always sent. Callers learn of failure from the returned ProcResult, not from an
    ''' exception.
    ''' </summary>
    Public Function Execute(Optional AssetTypeID As Integer? = Nothing, Optional SalesOrderAssetTypeID As Integer? = Nothing, Optional SalesOrderID As Integer? = Nothing, Optional IsSelected As Boolean = False) As GALROREN.Common.DAL.Framework.ProcResult
      '''''''''''''''''''''''''''''''''''''''''''''''''
      ' GET OBJ DAL CODE
      '''''''''''''''''''''''''''''''''''''''''''''''''

      Dim parameters As New List(Of SqlClient.SqlParameter)
      ' Stays Nothing and is passed unchanged to each Finalise call.
      Dim callingProc As String = Nothing

      '''''''''''''''''''''''''''''''''''''''''''''''''
      ' SET PARAMETERS
      '''''''''''''''''''''''''''''''''''''''''''''''''

      GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

      ' The outer Try exists so that HideDALHourGlass runs on every exit, including the Return
      ' inside it.
      Try

        parameters.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
        parameters.Add(ParameterHelper.CreateParameter("SalesOrderAssetTypeID", SqlDbType.Int, ParameterDirection.Input, SalesOrderAssetTypeID))
        parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
        parameters.Add(ParameterHelper.CreateParameter("IsSelected", SqlDbType.Bit, ParameterDirection.Input, IsSelected))

        '''''''''''''''''''''''''''''''''''''''''''''''''
        ' SET RESULT INFO OBJECT
        '''''''''''''''''''''''''''''''''''''''''''''''''

        Dim ProcResult As New Framework.ProcResult With {
          .ProcName = "usp_ProcessSalesOrderAssetType",
          .RootName = "SalesOrderAssetType",
          .Parameters = parameters,
          .ProcType = Constants.Enums.ProcType.PROCESS}

        '''''''''''''''''''''''''''''''''''''''''''''''''
        ' RUN PROC
        '''''''''''''''''''''''''''''''''''''''''''''''''

        '##### SHOW HOURGLASS
        APSV.ShowDALHourGlass?.Invoke()

        ' These are created before the inner Try so that its Finally can reach them even when
        ' opening the connection fails.
        Dim DBConn As New Framework.Connection
        Dim Command As New SqlClient.SqlCommand
        ' Ticks are taken before the connection opens, so the timing handed to Finalise includes
        ' connect time.
        Dim stopWatchStartTicks As Long = Date.Now.Ticks

        ' A fresh builder for each call keeps messages from an earlier Execute out of this result.
        _infoMessage = New Text.StringBuilder
        Try

          ' A failed open is turned into an exception so that it lands in the general Catch and
          ' ConnectionError reaches the result.
          If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)

          Command.Connection = DBConn.Conn
          Command.CommandType = CommandType.StoredProcedure
          ' The timeout is looked up per procedure instead of using the SqlCommand default.
          Command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderAssetType)
          Command.CommandText = ProcResult.ProcName
          Command.Parameters.AddRange(parameters.ToArray)

          '''''''''''''''''''''''''''''''''''''''''''''''''
          ' INFO MESSAGES
          '''''''''''''''''''''''''''''''''''''''''''''''''
          ' Server info messages raised during the call are appended to _infoMessage, which is
          ' recreated for each call and handed to ProcResult.Information in Finally.
          AddHandler Command.Connection.InfoMessage, AddressOf Proc_InfoMessage

          '''''''''''''''''''''''''''''''''''''''''''''''''
          ' EXECUTE
          '''''''''''''''''''''''''''''''''''''''''''''''''
          Command.ExecuteNonQuery()

          ' Only non-web callers save this expiry value, and only after ExecuteNonQuery returns
          ' without throwing.
          If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(20160)

          ' Set INFO
          ProcResult.Finalise(callingProc, stopWatchStartTicks, Nothing, Nothing, Nothing, False)

        Catch SQLEx As SqlClient.SqlException
          '''''''''''''''''''''''''''''''''''''''''''''
          ' SQL Exception occured
          '''''''''''''''''''''''''''''''''''''''''''''
          ' Set INFO
          ProcResult.Finalise(callingProc, stopWatchStartTicks, Nothing, Nothing, SQLEx, False)

        Catch ex As Exception
          '''''''''''''''''''''''''''''''''''''''''''''
          ' Other Exception occured
          '''''''''''''''''''''''''''''''''''''''''''''
          ' Set INFO
          ProcResult.Finalise(callingProc, stopWatchStartTicks, Nothing, ex, Nothing, False)

        Finally

          '''''''''''''''''''''''''''''''''''''''''''''
          ' CLEANUP
          '''''''''''''''''''''''''''''''''''''''''''''
          ' Set INFO
          ProcResult.Information = _infoMessage

          ' Detach the info message handler
          If Command.Connection IsNot Nothing Then
            ' The handler is only attached once Connection is set, so this guard covers the case
            ' where the open failed before that assignment.
            RemoveHandler Command.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          '''''''''''''''''''''''''''''''''''''''''''''''''
          ' Expire cache related to the proc
          '''''''''''''''''''''''''''''''''''''''''''''''''
          CacheExpiry.ExpireProcessRelatedCache()

          ' Close connections
          If DBConn IsNot Nothing Then
            ' CloseConn runs first and Dispose follows, so the connection is released even after a
            ' failed call.
            DBConn.CloseConn()
          End If

          DBConn.Dispose()

        End Try

        ' The outer Finally still runs before the caller receives this result.
        Return ProcResult

      Finally

        '##### HIDE HOURGLASS
        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

    ''' <summary>
    ''' This relies on Execute having created _infoMessage before attaching the handler, and it
    ''' appends one line per server message.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      '''''''''''''''''''''''''''''''''''''''''''''''''
      ' Record the info message which may occur
      '''''''''''''''''''''''''''''''''''''''''''''''''
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
