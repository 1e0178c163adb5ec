' Runs the stored procedure usp_ProcessServiceContractItemImport_Delete for an optional service
' contract and reports the outcome on a ProcResult instead of throwing. Execute builds the
' parameter and opens a Connection from the stored credentials. It sends SQL info messages through
' Proc_InfoMessage into a StringBuilder that is replaced on each call, then runs the command
' without reading rows. On every path the inner Finally attaches the gathered messages, detaches
' the handler, clears related caches through CacheExpiry and closes the connection, and the outer
' Finally hides the busy indicator.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports System.Linq
Imports GALROREN.Common.DAL.Constants

Namespace Silos.ServiceContractItemImport_Delete
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Holds the server messages for the current Execute only; it is replaced at the start of each
  ''' call and handed to the result in the Finally.
  ''' </summary>
  Private _infoMessage As StringBuilder
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ServiceContractItemImport_Delete"
  ''' <summary>
  ''' Gets the corresponding CacheItemID, giving a value indicating whether (True) or not (False) a cache exists for the cacheid.
  ''' </summary>
  ''' <value>Boolean value indicating whether (True) or not (False) a cache exists for the cacheid.</value>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached item has this ID, so both no match and a duplicate ID
      ' give False.
      CacheExists = CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
  Public Function Execute(Optional ServiceContractID As Integer? = Nothing) As ProcResult
    Dim parameters As New List(Of SqlParameter)
    Dim fullProcName As String = Nothing

    Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

    Try
      parameters.Add(Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))



      Dim ProcResult As New ProcResult
      With ProcResult
        .ProcName = "usp_ProcessServiceContractItemImport_Delete"
        .RootName = "ServiceContractItemImport_Delete"
        .Parameters = parameters
        .ProcType = DAL.Constants.Enums.ProcType.PROCESS
      End With

      ' Shown inside the outer Try, so the outer Finally hides it even if a later step throws.
      Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

      Dim oConn As New Connection
      Dim cmd As New SqlCommand
      Dim StartTicks As Long = DateTime.Now.Ticks

      'Reinitialise the _infoMessage StringBuilder for each ProcResult.
      _infoMessage = New StringBuilder
      Try
        ' A failed open becomes an exception carrying ConnectionError, so the general Catch
        ' records it on the result.
        If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConn.ConnectionError)
        'Open Database

        cmd.Connection = oConn.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_ProcessServiceContractItemImport_Delete)
        cmd.CommandText = ProcResult.ProcName

        cmd.Parameters.AddRange(parameters.ToArray)

        'Info Message handler...
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

        cmd.ExecuteNonQuery()
        If Not Common.Helpers.APSV.IsWeb Then
          ' Runs only outside the web host, and only after the procedure has finished without
          ' error.
          Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(19548)
        End If
        ProcResult.Finalise(fullProcName, StartTicks)
      Catch sqlError As SqlException
        ' Neither Catch rethrows, so callers must check the ProcResult to learn of a failure.
        ProcResult.Finalise(fullProcName, StartTicks, , , sqlError)
      Catch ex As Exception
        ProcResult.Finalise(fullProcName, StartTicks, , ex)
      Finally
        'Always set the Information.
        ProcResult.Information = _infoMessage
        'Always stop listenting for messages.
        If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        'Expire Cache based on the procname as the trigger.
        CacheExpiry.ExpireProcessRelatedCache()
        If oConn IsNot Nothing Then oConn.CloseConn()
        oConn.Dispose()
      End Try

      Return ProcResult
    Finally
      Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub


End Class
End Namespace
