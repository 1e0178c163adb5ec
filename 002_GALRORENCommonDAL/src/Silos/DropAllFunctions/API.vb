' Runs the usp_Admin_ProcessDropAllFunctions stored procedure with no parameters and reports the
' outcome as a ProcResult. Messages the server sends during the run are collected through the
' connection's InfoMessage event into a StringBuilder, which is copied to the result whatever the
' outcome. After every run, the process-related cache expiry hook is invoked before the connection
' is closed.
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DropAllFunctions

Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Dim _infoMessage As StringBuilder

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "DropAllFunctions"

  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList
              Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function Execute() As ProcResult
    Dim parameters As New List(Of SqlParameter)
    Dim procedureOwner As String = Nothing
    APSV.LastActivityDateTime = Date.Now
    Try
      Dim procResult As New ProcResult With {
        .ProcName = "usp_Admin_ProcessDropAllFunctions",
        .RootName = "DropAllFunctions",
        .Parameters = parameters,
        .ProcType = Constants.Enums.ProcType.PROCESS
      }

      APSV.ShowDALHourGlass?.Invoke()

      Dim conn As New Connection()

      Dim sqlc As New SqlCommand()

      Dim dtStart As Long = DateTime.Now.Ticks
      ' This is reset on each call, and Proc_InfoMessage appends to it, so it must exist before
      ' the handler is attached.
      _infoMessage = New StringBuilder
      Try

        If Not conn.OpenConn(_appDbCredentials.Server,
                         _appDbCredentials.Database,
                         _appDbCredentials.UserName,
                         _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If

        sqlc.Connection = conn.Conn
        sqlc.CommandType = CommandType.StoredProcedure
        sqlc.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Admin_ProcessDropAllFunctions)
        sqlc.CommandText = procResult.ProcName
        sqlc.Parameters.AddRange(parameters.ToArray)
        ' The handler is attached to the connection rather than the command, so it is removed in
        ' Finally to keep it from outliving the call.
        AddHandler sqlc.Connection.InfoMessage, AddressOf Proc_InfoMessage
        sqlc.ExecuteNonQuery()

        procResult.Finalise(procedureOwner, dtStart, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        ' SQL errors go in the fifth argument and other exceptions in the fourth, so Finalise can
        ' tell them apart.
        procResult.Finalise(procedureOwner, dtStart, Nothing, Nothing, ex, False)
      Catch ex As Exception
        procResult.Finalise(procedureOwner, dtStart, Nothing, ex, Nothing, False)
      Finally
        procResult.Information = _infoMessage

        ' The connection is still Nothing if opening failed before it was assigned.
        If sqlc.Connection IsNot Nothing Then
          RemoveHandler sqlc.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If

        CacheExpiry.ExpireProcessRelatedCache()

        conn?.CloseConn()
        conn?.Dispose()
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
