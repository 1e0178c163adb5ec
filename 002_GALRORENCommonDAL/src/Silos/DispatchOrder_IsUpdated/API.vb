' Runs one stored procedure that processes updated dispatch orders, optionally for a single order
' ID, and returns a ProcResult describing the outcome instead of throwing. Execute opens a
' connection with the stored credentials. While the command runs, Proc_InfoMessage gathers the
' server's info messages into an instance-level StringBuilder. Cleanup then detaches that handler,
' expires process-related cache and closes the connection. The outer Finally hides the hourglass
' shown before connecting.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Framework.Connection
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DispatchOrder_IsUpdated

Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As StringBuilder
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "DispatchOrder_IsUpdated"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached item has the ID, so a missing ID or a duplicated one
      ' both give False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#Region "SPs"

  Public Function Execute(Optional DispatchOrderID? As Integer = Nothing) As ProcResult
    Dim p As New List(Of SqlParameter)
    Dim ProcQuery As String = Nothing

    'APSV Hourglass
    APSV.LastActivityDateTime = Date.Now

    Try
      ' The parameter is added even when no ID is passed, with Nothing as its value.
      p.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))

      Dim r As New ProcResult With {.ProcName = "usp_ProcessDispatchOrder_IsUpdated",
                                    .RootName = "DispatchOrder_IsUpdated",
                                    .Parameters = p,
                                    .ProcType = Enums.ProcType.PROCESS}

      'APSV Hourglass
      APSV.ShowDALHourGlass?.Invoke()

      Dim Cnn As New Connection
      Dim Cmd As New SqlCommand

      Dim ProcStartTime As Long = Date.Now.Ticks

      ' Replaced on each call so Information carries only this run's messages.
      _infoMessage = New StringBuilder()
      Try
#Region "Connect"

        If Not Cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(Cnn.ConnectionError)
        End If

#End Region
        Cmd.Connection = Cnn.Conn
        Cmd.CommandType = CommandType.StoredProcedure
        Cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessDispatchOrder_IsUpdated)
#Region "Execute"

        Cmd.CommandText = r.ProcName
        Cmd.Parameters.AddRange(p.ToArray)
        ' Attached before executing so messages raised during the procedure are captured.
        AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        Cmd.ExecuteNonQuery()

        ' The web cache expiry is saved only when not running as web.
        If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(22487)

#End Region

        ' Success path: no exception is passed. The catches pass a SqlException in the fifth slot
        ' and any other exception in the fourth.
        r.Finalise(ProcQuery, ProcStartTime)

      Catch sqlex As SqlException
#Region "SQLException"

        r.Finalise(ProcQuery, ProcStartTime, , , sqlex)

#End Region
      Catch ex As Exception
#Region "Exception"

        r.Finalise(ProcQuery, ProcStartTime, , ex)

#End Region
#Region "Clean Up"

      Finally
        ' Set in Finally so the messages reach the result on failure as well as success.
        r.Information = _infoMessage
        If Cmd.Connection IsNot Nothing Then
          RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If
        CacheExpiry.ExpireProcessRelatedCache()

        If Cnn IsNot Nothing Then Cnn.CloseConn()

        Cnn.Dispose()
#End Region
      End Try

      ' Errors are recorded in r rather than rethrown, so callers must inspect it.
      Return r
    Finally
      'APSV Hourglass
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

#End Region

#Region "InfoMessage"

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

#End Region

End Class

End Namespace
