' Runs the manual-add client invoice stored procedure and wraps its outcome in a ProcResult.
' Execute builds the parameters and opens a connection with the stored credentials. It then runs
' the procedure and reads the invoice id back from the in-out parameter. Whatever happens, it
' clears related caches and closes the connection. Server info messages are collected into a
' per-call buffer through Proc_InfoMessage, and the buffer ends up in ProcResult.Information. A
' busy indicator is shown for the whole call and hidden in the outer Finally.
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoice_AddManual
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As StringBuilder
  Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ClientInvoice_AddManual"
  ''' <summary>
  ''' True only when exactly one cached item has this id, so no match and a duplicate pair both give
  ''' False.
  ''' </summary>
  Public ReadOnly Property CacheExists( ByVal id As Long ) As Boolean
    Get
      Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' uses dbcredentials to ctor
  ''' </summary>
  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    Me._appDbCredentials = appDbCredentials
  End Sub

  Public Function Execute(
      Optional ByVal ClientID As Integer? = Nothing,
      Optional ByVal ClientInvoiceID As Integer? = Nothing,
      Optional ByVal ClientPORef As String = Nothing
    ) As ProcResult

    Dim parameters As New List(Of SqlParameter)
    Dim cacheID As String = Nothing

    APSV.LastActivityDateTime = DateTime.Now
    Try

      parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
      ' InputOutput, so the procedure can write an invoice id back into this parameter, and that
      ' value is read after execution.
      parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.InputOutput, ClientInvoiceID))
      parameters.Add(ParameterHelper.CreateParameter("ClientPORef", SqlDbType.VarChar, ParameterDirection.Input, ClientPORef))

      Dim procResult = New ProcResult With {.ProcName = "usp_ProcessClientInvoice_AddManual", .RootName = "ClientInvoice_AddManual", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

      APSV.ShowDALHourGlass?.Invoke()

      Dim conn As New Framework.Connection
      Dim cmd As New SqlCommand
      Dim ts As Long = DateTime.Now.Ticks

      ' A fresh buffer for each call keeps messages from an earlier call out of this result.
      _infoMessage = New StringBuilder
      Try

        If conn.OpenConn(_appDbCredentials.Server,
                         _appDbCredentials.Database,
                         _appDbCredentials.UserName,
                         _appDbCredentials.Password) = False Then
          Throw New Exception(conn.ConnectionError)
        End If

        cmd.Connection = conn.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessClientInvoice_AddManual)
        cmd.CommandText = procResult.ProcName
        cmd.Parameters.AddRange(parameters.ToArray)

        ' The handler is attached before execution so that messages raised while the procedure
        ' runs are captured. It is removed again in Finally.
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        cmd.ExecuteNonQuery()

        '' set return value if needed
        If cmd.Parameters("@ClientInvoiceID").Value Is DBNull.Value Then
          procResult.ReturnValue = Nothing
        Else
          ' A DBNull output becomes Nothing above. Otherwise, for example, an output of 1234
          ' becomes a ReturnValue of 1234.
          procResult.ReturnValue = CType(cmd.Parameters("@ClientInvoiceID").Value, Integer?)
        End If


        ' Non-web callers record a web cache expiry with this fixed code; web callers skip it.
        If APSV.IsWeb = False Then
          APSV.DataLayer.DBWebCacheExpiry.Save(22210)
        End If

        procResult.Finalise(cacheID, ts)

      Catch ex1 As SqlException
        procResult.Finalise(cacheID, ts, sqlException:=ex1)
      Catch ex2 As Exception
        ' Failures inside this block are stored through Finalise instead of being rethrown, so the
        ' caller gets a ProcResult either way.
        procResult.Finalise(cacheID, ts, exception:=ex2)
      Finally
        procResult.Information = Me._infoMessage

        If cmd.Connection IsNot Nothing Then
          ' If OpenConn failed, cmd.Connection was never set, and this guard skips the removal.
          RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If

        ' Runs even when the procedure failed, so the caches are cleared in every outcome.
        CacheExpiry.ExpireProcessRelatedCache()

        If conn IsNot Nothing Then conn.CloseConn()

        conn.Dispose()
      End Try

      Return procResult

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class
End Namespace
