' Runs a parameterless stored procedure that drops SQL role members and reports the outcome as a
' ProcResult. Unlike the add counterpart, it performs no user or permission check. Execute opens a
' connection from the credentials given at construction and runs the procedure. Proc_InfoMessage
' gathers server info messages into _infoMessage, and the Finally block attaches them to the
' result whether the call succeeded or threw. The hourglass callbacks bracket the work, and hiding
' runs in the outer Finally.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SQLRoleMember_DropAll
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As Text.StringBuilder

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Friend Property CacheItemList As New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
  Friend Property CacheName As String = "SQLRoleMember_DropAll"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached item has the id, so duplicate ids also give False.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function Execute() As ProcResult

    Dim parms As New List(Of SqlParameter)
    Dim currentUser As String = Nothing
    APSV.LastActivityDateTime = Date.Now

    Try
      Dim result As New ProcResult With {.ProcName = "usp_Permissions_ProcessSQLRoleMember_DropAll",
                                         .RootName = "SQLRoleMember_DropAll",
                                         .Parameters = parms,
                                         .ProcType = Constants.Enums.ProcType.PROCESS}

      APSV.ShowDALHourGlass?.Invoke()

      Dim conn As New GALROREN.Common.DAL.Framework.Connection
      Dim proc As New SqlCommand
      Dim sqlStartTime = Date.Now.Ticks

      _infoMessage = New Text.StringBuilder
      Try
        ' A failed open becomes an exception so the shared Catch blocks record it on the result.
        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

        proc.Connection = conn.Conn
        proc.CommandType = CommandType.StoredProcedure
        proc.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessSQLRoleMember_DropAll)
        proc.CommandText = result.ProcName

        proc.Parameters.AddRange(parms.ToArray)
        AddHandler proc.Connection.InfoMessage, AddressOf Proc_InfoMessage

        proc.ExecuteNonQuery()
        result.Finalise(currentUser, sqlStartTime)

      Catch sqlex As SqlException
        result.Finalise(currentUser, sqlStartTime,,, sqlex)
      Catch ex As Exception
        result.Finalise(currentUser, sqlStartTime,, ex)
      Finally
        result.Information = _infoMessage
        ' The handler is detached before the connection closes, whether or not execution
        ' succeeded.
        If proc?.Connection IsNot Nothing Then RemoveHandler proc.Connection.InfoMessage, AddressOf Proc_InfoMessage
        Silos.SQLRoleMember_DropAll.CacheExpiry.ExpireProcessRelatedCache()
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try

      Return result

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' Called by the connection for each informational server message; appends it as one line.
  ''' </summary>
  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class

Public Class CacheExpiry

  Public Shared Sub ExpireProcessRelatedCache()

  End Sub

End Class
End Namespace
