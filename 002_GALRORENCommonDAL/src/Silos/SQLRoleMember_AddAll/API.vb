' Runs a parameterless stored procedure that processes SQL role members, adding an access check
' and returning a ProcResult. When a WebUID is given, Execute first confirms that the user exists
' and that their role has full access. In web mode it refuses to run without a WebUID. It then
' opens a connection from the credentials given at construction and runs the procedure.
' Proc_InfoMessage collects server info messages into _infoMessage, and the result records success
' or the caught exception. A cache-expiry hook runs after every attempt, and the hourglass
' callbacks bracket the call.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SQLRoleMember_AddAll
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As Text.StringBuilder

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Friend Property CacheItemList As New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
  Friend Property CacheName As String = "SQLRoleMember_AddAll"

  ''' <summary>
  ''' True only when exactly one cached item has this id; zero matches or duplicate ids both give
  ''' False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function Execute(Optional WebUID As Integer? = Nothing) As ProcResult

    Dim parms As New List(Of SqlParameter)
    Dim currentUser As String = Nothing
    APSV.LastActivityDateTime = Date.Now

    Try
      Dim result As New ProcResult With {.ProcName = "usp_Permissions_ProcessSQLRoleMember_AddAll",
                                         .RootName = "SQLRoleMember_AddAll",
                                         .Parameters = parms,
                                         .ProcType = Constants.Enums.ProcType.PROCESS}

      ' In web mode a caller identity is required; without one the result is finalised and
      ' returned before any database work.
      If APSV.IsWeb AndAlso WebUID Is Nothing Then
        result.Finalise(Nothing, Nothing,, Nothing, Nothing, True)
        Return result
      End If

      If WebUID IsNot Nothing Then
        Dim res As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If res.Success = False Then
          result.Finalise(currentUser, Nothing, res.ExtendedErrorMessage)
          Return result
        Else
          currentUser = res.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          ' The role id from the user's first row is checked for full access against a fixed
          ' value; an empty result means the user has no permission.
          res = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, res.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If res.Success = False Then
            result.Finalise(currentUser, Nothing, res.ExtendedErrorMessage)
            Return result
          ElseIf GeneralHelpers.IsEmpty(res.Data) Then
            result.Finalise(currentUser, Nothing, "The current user does not have role security permission to edit this data")
            Return result
          End If
        End If
      End If

      APSV.ShowDALHourGlass?.Invoke()

      Dim conn As New GALROREN.Common.DAL.Framework.Connection
      Dim proc As New SqlCommand
      Dim sqlStartTime = Date.Now.Ticks

      _infoMessage = New Text.StringBuilder
      Try
        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

        proc.Connection = conn.Conn
        proc.CommandType = CommandType.StoredProcedure
        proc.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessSQLRoleMember_AddAll)
        proc.CommandText = result.ProcName

        proc.Parameters.AddRange(parms.ToArray)
        ' Server messages raised during execution are appended to _infoMessage, which is reset
        ' above on each call.
        AddHandler proc.Connection.InfoMessage, AddressOf Proc_InfoMessage

        proc.ExecuteNonQuery()
        result.Finalise(currentUser, sqlStartTime)

      Catch sqlex As SqlException
        result.Finalise(currentUser, sqlStartTime,,, sqlex)
      Catch ex As Exception
        result.Finalise(currentUser, sqlStartTime,, ex)
      Finally
        ' Runs on success and failure alike, so the result always carries the collected messages
        ' and the connection is closed.
        result.Information = _infoMessage
        If proc?.Connection IsNot Nothing Then RemoveHandler proc.Connection.InfoMessage, AddressOf Proc_InfoMessage
        Silos.SQLRoleMember_AddAll.CacheExpiry.ExpireProcessRelatedCache()
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try

      Return result

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class

Public Class CacheExpiry

  Public Shared Sub ExpireProcessRelatedCache()

  End Sub

End Class
End Namespace
