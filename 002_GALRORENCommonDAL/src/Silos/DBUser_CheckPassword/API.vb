' Runs the usp_Permissions_ProcessDBUser_CheckPassword stored procedure with a user id, password
' and web id, and returns a ProcResult whose ReturnValue is the DBUserID the procedure writes
' back. In web mode a web id is required. Whenever one is given, the caller's security row and
' role access are checked through other DataLayer silos before the database is touched. Server
' info messages are gathered through a connection event into a per-instance StringBuilder and
' copied to the result, and process-related cache is expired after every execution attempt.
Imports Microsoft.Data

Namespace Silos.DBUser_CheckPassword

    Public Class API

#Region "Fields"

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        Private _infoMessage As Text.StringBuilder

#End Region

#Region "Properties"

        Friend Property CacheItemList As Concurrent.BlockingCollection(Of DAL.Framework.CacheItem) = New Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)

        Friend Property CacheName As String = "DBUser_CheckPassword"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As DAL.Framework.CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Methods"

        Public Function Execute(Optional DBUserID As Integer? = Nothing,
                                Optional UserPassword As String = Nothing,
                                Optional WebUID As Integer? = Nothing
                                ) As DAL.Framework.ProcResult

            Dim Result As DAL.Framework.ProcResult

            Dim SQLParameters As New List(Of SqlClient.SqlParameter)

            Dim CompositeUserName As String = Nothing

            Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
            Try

                ' InputOutput lets the procedure overwrite DBUserID, and its new value is read
                ' back after execution.
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                ' Parameters refers to the same list whose parameter objects go to the command, so
                ' after execution it holds the written-back DBUserID.
                Result = New DAL.Framework.ProcResult() With {
                    .ProcName = "usp_Permissions_ProcessDBUser_CheckPassword",
                    .RootName = "DBUser_CheckPassword",
                    .IsHideParameterText = True,
                    .Parameters = SQLParameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }

                ' In web mode a missing WebUID ends the call before any lookup or connection, with
                ' the final Finalise argument set True.
                If Common.Helpers.APSV.IsWeb AndAlso WebUID Is Nothing Then
                    Result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)  'eg in web 'no web-uid
                    Return Result
                End If

                If WebUID IsNot Nothing Then

                    ' The first security row supplies the user name reported to Finalise and the
                    ' role id passed, with the fixed first argument, to the full-access check.
                    ' Empty data from that check means no permission.
                    Dim cache As DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not cache.Success Then
                        Result.Finalise(CompositeUserName, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing)
                        Return Result
                    Else
                        CompositeUserName = cache.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        cache = Common.Helpers.APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, cache.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                        If Not cache.Success Then
                            Result.Finalise(CompositeUserName, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing)
                            Return Result
                        Else
                            If Common.Helpers.GeneralHelpers.IsEmpty(cache.Data) Then
                                Result.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing)
                                Return Result
                            End If
                        End If
                    End If

                End If

                ' The hourglass is shown only once the checks pass, while the outer Finally hides
                ' it on every return.
                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim DBConnection As New DAL.Framework.Connection
                Dim SqlCmd As New SqlClient.SqlCommand
                Dim QueryStartTime As Long = DateTime.Now.Ticks
                ' Reset on each call before the handler is attached, so Information holds only
                ' this execution's messages.
                _infoMessage = New Text.StringBuilder
                Try

                    If Not DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(DBConnection.ConnectionError)
                    End If

                    SqlCmd.Connection = DBConnection.Conn
                    SqlCmd.CommandType = CommandType.StoredProcedure
                    SqlCmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_CheckPassword)
                    SqlCmd.CommandText = Result.ProcName

                    SqlCmd.Parameters.AddRange(SQLParameters.ToArray)

                    ' InfoMessage fires for PRINT output and low-severity messages on the
                    ' connection, and Proc_InfoMessage appends each one.
                    AddHandler SqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    SqlCmd.ExecuteNonQuery()

                    ' A DBNull output becomes Nothing; otherwise the value is kept as a nullable
                    ' integer.
                    If SqlCmd.Parameters("@DBUserID").Value Is DBNull.Value Then
                        Result.ReturnValue = Nothing
                    Else
                        Result.ReturnValue = CType(SqlCmd.Parameters("@DBUserID").Value, Integer?)  'assign top-level value so that I can use in Properties.
                    End If

                    ' DBWebCacheExpiry.Save is called with a fixed id only outside web mode, and
                    ' only when execution did not throw.
                    If Not Common.Helpers.APSV.IsWeb Then
                        Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(18246)
                    End If

                    Result.Finalise(CompositeUserName, QueryStartTime)

                Catch sqlex As SqlClient.SqlException
                    Result.Finalise(CompositeUserName, QueryStartTime, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    Result.Finalise(CompositeUserName, QueryStartTime, Nothing, ex, Nothing)
                Finally
                    ' Information is set whether the call succeeded or failed.
                    Result.Information = _infoMessage
                    ' Connection is still Nothing when opening failed, because the exception comes
                    ' before it is assigned, so the handler is removed only if a connection was
                    ' set.
                    If SqlCmd.Connection IsNot Nothing Then
                        RemoveHandler SqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs after success and after failure alike.
                    CacheExpiry.ExpireProcessRelatedCache()
                    DBConnection?.CloseConn()
                    DBConnection.Dispose()
                End Try

                Return Result

            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Each message goes on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

End Namespace
