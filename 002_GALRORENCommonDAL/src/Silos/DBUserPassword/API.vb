' Saves a database user's password through a stored procedure and reports the outcome in a
' ProcResult. The constructor keeps the database credentials that Save later uses to open its
' connection. Save first runs a web-side permission gate. Without a WebUID on web it refuses at
' once. With one, it loads that user's security record and checks their role before any database
' write. It then runs the procedure, reads back the output DBUserID, and expires related caches
' whether or not the save succeeded.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DBUserPassword
Public Class API
  ''' <summary>
  ''' Supplied once at construction and used as-is for every connection Save opens.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "DBUserPassword"

  ''' <summary>
  ''' True only when exactly one cached item carries the id, so both zero matches and duplicates
  ''' give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Errors from connecting or executing are caught into the returned result rather than thrown.
  ''' Errors in the security lookups before that are not caught here and leave through the outer
  ''' Finally.
  ''' </summary>
  Public Function Save(DBUserID As Integer?,
                       UserPassword As String,
                       WebUID As Integer?) As ProcResult
    Dim parameters As New List(Of SqlParameter)
    Dim UserName As String = Nothing

    'For webUserActivityTracker
    APSV.LastActivityDateTime() = Date.Now

    Try
      ' InputOutput, so the id the procedure sets can be read back after execution even when the
      ' caller passes no value.
      parameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
      parameters.Add(ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))
      parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      Dim result As New ProcResult With {.ProcName = "usp_Permissions_SaveDBUserPassword",
                                               .RootName = "DBUserPassword",
                                               .IsHideParameterText = True,
                                               .Parameters = parameters,
                                               .ProcType = Constants.Enums.ProcType.SAVE}

      'Mobile - WebUID will be nothing as we dont want to force cross login system security
      If APSV.IsWeb = True AndAlso Not WebUID.HasValue Then
        result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True) 'Permission denied
        Return result
      ElseIf WebUID.HasValue Then
        'Security Check - Web only
        Dim ValueCheckResult As CacheItem
        ValueCheckResult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not ValueCheckResult.Success Then
          result.Finalise(UserName, Nothing, ValueCheckResult.ExtendedErrorMessage, Nothing, Nothing, False)
          Return result
        Else
          ' The composite user name from this first row is passed into every later Finalise call
          ' on this path.
          Dim job As DataRow = ValueCheckResult.Data.Rows(0)
          UserName = job.Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

          'Now verify the record is within their scope
          ValueCheckResult = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, job.Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not ValueCheckResult.Success Then
            result.Finalise(UserName, Nothing, ValueCheckResult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If

          ' A successful check that returns no data means the role lacks full access, so the save
          ' is refused.
          If GeneralHelpers.IsEmpty(ValueCheckResult.Data) Then
            result.Finalise(UserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return result
          End If
        End If
      End If

      APSV.ShowDALHourGlass?.Invoke()

      ' Ticks are taken before the connection opens, so the timing given to Finalise includes
      ' connection time.
      Using conn As New Connection
        Dim Stopper As Long = Date.Now.Ticks

        Try
          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(conn.ConnectionError)
          Else
            Dim command As New SqlCommand
            command.Connection = conn.Conn
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUserPassword)
            command.CommandText = result.ProcName
            command.Parameters.AddRange(parameters.ToArray)
            command.ExecuteNonQuery()

            ' A procedure that leaves the output unset becomes a failure through the generic
            ' Exception handler below.
            If command.Parameters("@DBUserID").Value Is DBNull.Value Then
              Throw New Exception("No value was returned for DBUserID")
            Else
              result.ReturnValue = command.Parameters("@DBUserID").Value
            End If

            ' Only non-web callers record a cache expiry in the database here.
            If Not APSV.IsWeb Then
              APSV.DataLayer.DBWebCacheExpiry.Save(18257)
            End If

            result.Finalise(UserName, Stopper, Nothing, Nothing, Nothing, False)
          End If
        Catch dbEx As SqlException
          result.Finalise(UserName, Stopper, Nothing, Nothing, dbEx, False)
        Catch ex As Exception
          result.Finalise(UserName, Stopper, Nothing, ex, Nothing, False)
        Finally
          ' Runs after success and after failure alike, so save-related cache is expired even when
          ' nothing was written.
          CacheExpiry.ExpireSaveRelatedCache()

          If conn IsNot Nothing Then conn.CloseConn()
        End Try
      End Using

      Return result
    Finally
      ' Runs on every exit, including the early permission returns that happen before the
      ' hourglass is shown.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
