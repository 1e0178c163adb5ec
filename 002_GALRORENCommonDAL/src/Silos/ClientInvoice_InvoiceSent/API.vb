Option Explicit On
Option Strict On

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports System.Text
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoice_InvoiceSent

''' <summary>
''' Marks a client invoice as sent through a proc. It collects server messages, expires related
''' caches and reports errors on the result.
''' </summary>
Public Class API

#Region " Properties "

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As StringBuilder

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)

  Friend Property CacheName As String = "ClientInvoice_InvoiceSent"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region " Methods "

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Returns a ProcResult for proc and connection errors instead of throwing. Only errors raised
  ''' while building the parameters escape.
  ''' </summary>
  Public Function Execute(Optional ClientInvoiceID As Integer? = Nothing) As ProcResult

    Dim SQLParameters As New List(Of SqlParameter)
    Dim methodName As String = Nothing

    'increment the time so we know when the last activity occurred so we can dispose it nicely if idle.
    APSV.LastActivityDateTime = Date.Now

    Try

      'parameters
      SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))

      'setup proc - we have put this here doting the same proc again with different parameters 
      Dim result As New Framework.ProcResult With {
        .ProcName = "usp_ProcessClientInvoice_InvoiceSent",
        .RootName = "ClientInvoice_InvoiceSent",
        .Parameters = SQLParameters,
        .ProcType = Constants.Enums.ProcType.PROCESS
      }

      'does the user want to show the hour glass??
      APSV.ShowDALHourGlass?.Invoke()

      'objects
      Dim conn As New Framework.Connection
      ' Created before the inner Try so that Finally can read its Connection, which is still
      ' Nothing if opening failed.
      Dim sqlCmd As New SqlCommand
      Dim executeStartTicks As Long = Date.Now.Ticks
      'info message - we want to capture any print messages we are sending to SQL
      _infoMessage = New StringBuilder

      Try

        'open conn
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If

        'sql cmd
        sqlCmd.Connection = conn.Conn
        sqlCmd.CommandType = CommandType.StoredProcedure
        ' Uses the same key, 22219, that is saved to DBWebCacheExpiry after a successful run.
        sqlCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientInvoice_InvoiceSent)
        sqlCmd.CommandText = result.ProcName
        sqlCmd.Parameters.AddRange(SQLParameters.ToArray)

        ' Attached only after the connection is open, and detached in Finally.
        AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

        'execute non query on the connection object
        sqlCmd.ExecuteNonQuery()

        'set cache expiry for other users, but not web users as we use cache expiry on web to tell if sp has finished processing
        'could use checksum to tell, but this seems quicker
        If Not APSV.IsWeb Then
          APSV.DataLayer.DBWebCacheExpiry.Save(22219)
        End If

        'set proc results
        result.Finalise(methodName, executeStartTicks, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        'set proc results
        result.Finalise(methodName, executeStartTicks, Nothing, Nothing, ex, False)
      Catch ex As Exception
        'set proc results
        result.Finalise(methodName, executeStartTicks, Nothing, ex, Nothing, False)
      Finally

        ' If the connection failed to open, this is still empty.
        result.Information = _infoMessage

        'set info message
        If sqlCmd.Connection IsNot Nothing Then
          RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If

        'expire cache
        CacheExpiry.ExpireProcessRelatedCache()

        'close conn
        conn?.CloseConn()
        conn.Dispose() 'must use dispose here other conns will hang around in pool

      End Try

      ' Returned on success and on failure, so callers must check the result.
      Return result

    Finally

      'does the user want to show the hour glass??
      APSV.HideDALHourGlass?.Invoke()

    End Try

  End Function

  ''' <summary>
  ''' Raised for PRINT output and other informational server messages during ExecuteNonQuery.
  ''' </summary>
  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

#End Region

#Region " Children "

#End Region

End Class

End Namespace
