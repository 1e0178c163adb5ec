' Runs usp_ProcessClientInvoiceLineType_IsSelected with a client, an invoice line type and an
' IsSelected flag, as a process call that reads no rows. Execute builds the parameters, opens a
' connection, captures the server's info messages into the result, and finalises the ProcResult
' with timing and any error. Its Finally block always empties the related silo caches through
' CacheExpiry, whether or not the call succeeded, and then closes the connection. The hourglass
' hide callback runs last.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ClientInvoiceLineType_IsSelected
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceLineType_IsSelected"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' SQL and other errors from the call are recorded on the returned ProcResult by Finalise
    ''' rather than thrown.
    ''' </summary>
    Public Function Execute(Optional ByVal ClientID As Integer? = Nothing, Optional ByVal InvoiceLineTypeID As Integer? = Nothing, Optional ByVal IsSelected As Boolean = False) As ProcResult

      Dim Parameters As New List(Of SqlClient.SqlParameter)
      Dim currentUserID As String = Nothing

      GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceLineTypeID))
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("IsSelected", SqlDbType.Bit, ParameterDirection.Input, IsSelected))

        Dim result As ProcResult = New ProcResult With {
              .ProcName = "usp_ProcessClientInvoiceLineType_IsSelected",
              .RootName = "ClientInvoiceLineType_IsSelected",
              .Parameters = Parameters,
              .ProcType = Constants.Enums.ProcType.PROCESS
         }
        'show hourglass
        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim connection As New Connection
        Dim sqlCommand As New SqlClient.SqlCommand
        Dim [start] As Long = DateTime.Now.Ticks
        Dim infoMessage As New StringBuilder
        ' Appends each info message the server sends on this connection while the procedure runs.
        Dim infoHandler As SqlClient.SqlInfoMessageEventHandler = Sub(sender, e) infoMessage.AppendLine(e.Message)

        Try
          If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(connection.ConnectionError)
          End If

          sqlCommand.Connection = connection.Conn
          sqlCommand.CommandType = CommandType.StoredProcedure
          ' The timeout comes per procedure from the data layer.
          sqlCommand.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientInvoiceLineType_IsSelected)
          sqlCommand.CommandText = result.ProcName
          sqlCommand.Parameters.AddRange(Parameters.ToArray)
          ' Each call has its own builder so that no messages from other calls are included.
          AddHandler sqlCommand.Connection.InfoMessage, infoHandler
          sqlCommand.ExecuteNonQuery()

          ' Runs only outside the web host and only after ExecuteNonQuery succeeds; any exception
          ' skips it.
          If GALROREN.Common.Helpers.APSV.IsWeb = False Then GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(21609)

          'finalise
          result.Finalise(currentUserID, [start])

        Catch ex As SqlClient.SqlException
          result.Finalise(currentUserID, [start], SQLException:=ex)

        Catch ex As Exception
          result.Finalise(currentUserID, [start], Exception:=ex)

        Finally
          ' Whatever messages arrived are attached, even when the call failed.
          result.Information = infoMessage
          If sqlCommand.Connection IsNot Nothing Then
            ' Detaching stops the connection from holding a reference to this call's handler.
            RemoveHandler sqlCommand.Connection.InfoMessage, infoHandler
          End If

          ' Runs on success and failure alike, so dependent caches are emptied even if the update
          ' did not complete.
          CacheExpiry.ExpireProcessRelatedCache()

          'close connection
          If connection IsNot Nothing Then connection.CloseConn()
          connection.Dispose()
        End Try

        ' Callers check the finalised result for success, error details and messages.
        Return result

      Finally
        'hourglass
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
