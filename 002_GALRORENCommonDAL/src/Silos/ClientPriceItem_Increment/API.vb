' Runs the client price item increment procedure with asset type, client, date, amount, percent
' and invoice line type arguments, and returns the item count it reports. Execute packs its
' optional arguments into SQL parameters, opens a connection from the stored credentials, runs the
' command and reads back the count output. Server info messages are gathered into a per-instance
' builder through Proc_InfoMessage. Whatever the outcome, it then clears the related client price
' caches and closes the connection, and the hourglass callbacks wrap the whole call.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientPriceItem_Increment
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientPriceItem_Increment"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item carries this ID; no match, or duplicate matches,
        ' give False.
        Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Every argument is optional, and a Nothing value is handed to ParameterHelper as is. Success
    ''' or failure is recorded on the returned ProcResult through Finalise rather than thrown to the
    ''' caller.
    ''' </summary>
    Public Function Execute(Optional AssetTypeID As Integer? = Nothing, Optional ClientID As Integer? = Nothing, Optional ClientPriceItemCount As Integer? = Nothing, Optional FromDate As Date? = Nothing, Optional IncrementAmt As Decimal? = Nothing, Optional IncrementPercent As Decimal? = Nothing, Optional InvoiceLineTypeID As Integer? = Nothing) As ProcResult
      Dim sqlParams As List(Of SqlParameter) = New List(Of SqlParameter)
      Dim cacheExple As String = Nothing
      APSV.LastActivityDateTime = DateTime.Now

      Try
        Dim sqlParam As SqlParameter
        sqlParam = ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID)
        sqlParams.Add(sqlParam)
        sqlParam = ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
        sqlParams.Add(sqlParam)
        ' InputOutput so the procedure can write the item count back, and that value is read after
        ' execution.
        sqlParam = ParameterHelper.CreateParameter("ClientPriceItemCount", SqlDbType.Int, ParameterDirection.InputOutput, ClientPriceItemCount)
        sqlParams.Add(sqlParam)
        sqlParam = ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate)
        sqlParams.Add(sqlParam)
        sqlParam = ParameterHelper.CreateParameter("IncrementAmt", SqlDbType.Money, ParameterDirection.Input, IncrementAmt)
        sqlParams.Add(sqlParam)
        sqlParam = ParameterHelper.CreateParameter("IncrementPercent", SqlDbType.Decimal, ParameterDirection.Input, IncrementPercent)
        sqlParams.Add(sqlParam)
        sqlParam = ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceLineTypeID)
        sqlParams.Add(sqlParam)

        ' Assigning to the function name makes this ProcResult the object that the later Finalise
        ' calls fill in and the final Return hands back.
        Execute = New ProcResult With {.ProcName = "usp_ProcessClientPriceItem_Increment", .RootName = "ClientPriceItem_Increment", .Parameters = sqlParams, .ProcType = Enums.ProcType.PROCESS}

        APSV.ShowDALHourGlass?.Invoke

        Dim conn As New Connection
        Dim cmd As New SqlCommand
        Dim startTicks As Long = Date.Now.Ticks
        ' A new builder for each call keeps messages from an earlier run out of this result.
        _infoMessage = New Text.StringBuilder
        Try
          Dim success As Boolean = conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          If Not success Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          ' The timeout is looked up for this procedure from the data layer settings.
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessClientPriceItem_Increment)
          cmd.CommandText = Execute.ProcName
          cmd.Parameters.AddRange(sqlParams.ToArray)
          ' PRINT output and other low-severity server messages raised during the procedure arrive
          ' through this event and are appended to _infoMessage.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()
          ' A null output maps to Nothing; otherwise the value is converted to Integer?, so
          ' ReturnValue is either a count or Nothing.
          If cmd.Parameters("@ClientPriceItemCount").Value Is DBNull.Value Then
            Execute.ReturnValue = Nothing
          Else
            Execute.ReturnValue = CType(cmd.Parameters("@ClientPriceItemCount").Value, Integer?)
          End If

          Execute.Finalise(cacheExple, startTicks)
          Exit Try
        Catch sqlex As SqlException
          ' SQL errors go in the fifth argument and other errors in the fourth, so Finalise can
          ' tell them apart.
          Execute.Finalise(cacheExple, startTicks, Nothing, Nothing, sqlex)
          Exit Try
        Catch ex As Exception
          Execute.Finalise(cacheExple, startTicks, Nothing, ex)
          Exit Try
        Finally
          ' This runs on success and failure alike, so the collected messages are attached to the
          ' result either way.
          Execute.Information = _infoMessage

          If cmd.Connection IsNot Nothing Then
            ' Detaching the handler stops later commands on this connection object from writing
            ' into this builder.
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          ' Because this sits in Finally, even a failed run empties the dependent client price
          ' caches.
          CacheExpiry.ExpireProcessRelatedCache()

          If conn IsNot Nothing Then
            conn.CloseConn()
          End If

          conn.Dispose()
        End Try

      Finally
        ' This is in the outer Finally, so the hourglass is dismissed on every exit path.
        APSV.HideDALHourGlass?.Invoke
      End Try


      Return Execute
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class
End Namespace
