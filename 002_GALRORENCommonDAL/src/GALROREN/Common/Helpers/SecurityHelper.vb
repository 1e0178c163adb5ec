Imports GALROREN.Common.DAL
Imports RalnoRo
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports Google.Authenticator
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Net
Imports System.Net.Http
Imports System.Text
Namespace Global.GALROREN.Common.Helpers
''' <summary>
''' Keeps an application database's SQL Server logins, users, roles and permissions in line with the
''' user and role data the data layer reports, sends the account emails that go with that, and wraps
''' calls to a web service. ProcessAllSecurity runs a fixed chain of steps that each return a
''' JobHelperResult, stops at the first critical error, and reports progress through the AddInfo,
''' AddWarning and AddError delegates. Logins live in master as "&lt;APPNAMESPACE&gt;_&lt;user&gt;"
''' while database users carry the bare user name, so several steps open their own master
''' connection. The HTTP methods post JSON models and turn failed responses into error text.
''' </summary>
Public Class SecurityHelper
#Region "Process All Security"
    ''' <summary>
    ''' The order of steps matters. Memberships are dropped before roles are dropped and recreated,
    ''' because SQL Server will not drop a role that still has members. Missing users are created
    ''' only after login work, so CREATE USER ... FOR LOGIN can find its login. Memberships are
    ''' re-added once roles and users exist. The result is reassigned after each step and checked
    ''' for IsCriticalError. The value finally returned is the one from CheckLoginPasswordPolicy.
    ''' isDeployment switches the middle of the chain between rebuilding users and sending pending
    ''' emails.
    ''' </summary>
    Public Shared Function ProcessAllSecurity(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), AddError As Action(Of String), Optional isDeployment As Boolean = False, Optional sqlServerUserList As List(Of String) = Nothing) As GALROREN.Common.Structures.JobHelperResult

        Dim result As New GALROREN.Common.Structures.JobHelperResult

        AddInfo("Checking for Unauthorized SQL Sessions ...", True)
        ' Unauthorised sessions are handled first, so any login disabled and dropped here is gone
        ' before the later steps look at logins and users.
        result = ValidateSQLSessions(appDbService, AddInfo, AddWarning, AddError)
        If result.IsCriticalError Then
            Return result
        End If

        AddInfo("Clearing inactive Users ...", True)
        ' Removes database users that SQLUser_Invalid reports before memberships are touched. A
        ' failed DROP USER stops the whole chain, and users dropped earlier in that step stay
        ' dropped.
        result = ClearInvalidUsers(appDbService, AddInfo)
        If result.IsCriticalError Then
            Return result
        End If

        AddInfo("Dropping all Role Memberships ...", True)
        ' Membership removal has to come before ProcessAllRoles. Otherwise DROP ROLE on an invalid
        ' role that still has members would fail and stop the job.
        result = SQLRoleMemberDropAll(appDbService)
        If result.IsCriticalError Then
            Return result

        End If

        AddInfo("Processing all Roles ...", True)
        ' Drops roles that DBUserRole_InvalidSQLRole reports and creates those that
        ' DBUserRole_MissingSQLRole reports. The new roles stay empty until SQLRoleMemberAddAll
        ' runs near the end.
        result = ProcessAllRoles(appDbService)


        If result.IsCriticalError Then
            Return result
        End If

        ' Login cleanup runs on a live server, or during a deployment unless the target is the
        ' live backup database. Example: isDeployment = True, IsLiveBackupDatabase = True and
        ' IsLiveServer = False skips it. The same flags with IsLiveServer = True run it.
        If (isDeployment AndAlso Not appDbService.IsLiveBackupDatabase) OrElse APSV.DataLayer.IsLiveServer Then
            ' A caller may pass a ready-made user list. When none is given, one is loaded here
            ' through APSV.DataLayer, not through appDbService.
            If sqlServerUserList Is Nothing Then
                Dim userListResult As CacheItem = APSV.DataLayer.DBUser_SQLServerList.Get(False)
                If Not userListResult.Success Then
                    Return New GALROREN.Common.Structures.JobHelperResult(userListResult.ExtendedErrorMessage)
                End If
                Dim dbUserList As DataTable = userListResult.Data
                ' Names are lowercased because ClearInactiveLogins compares them with lowercased
                ' login names using a case-sensitive List.Contains.
                sqlServerUserList = (From r As DataRow In dbUserList Select r.Field(Of String)(DBUser_SQLServerList.Fields.USERNAME).ToLower).ToList
            End If

            AddInfo("Clearing inactive Logins ...", True)
            ' Drops master logins carrying this namespace's prefix whose user part is not in
            ' sqlServerUserList.
            result = ClearInactiveLogins(appDbService, sqlServerUserList, AddInfo, AddWarning)
            If result.IsCriticalError Then
                Return result
            End If
        End If

        AddInfo("Checking for missing Logins ...", True)
        ' This step does not create logins. For each user whose login is missing and who has no
        ' reset pending, it only files an admin password reset request. In the non-deployment
        ' branch below, resets are turned into logins through ProcessUser.
        result = CheckForMissingLogins(appDbService, AddInfo, AddWarning, AddError)
        If result.IsCriticalError Then
            Return result
        End If

        If isDeployment Then
            AddInfo("Processing all Windows Users ...", True)
            ' Each listed user goes through ProcessUser with isResetLogin False. Missing logins
            ' are created with the stored temporary password, existing logins keep their password,
            ' and each database user is dropped and recreated against its login.
            result = ProcessAllSQLServerUsers(appDbService)
            If result.IsCriticalError Then
                Return result
            End If

            AddInfo("Processing all User Passwords ...", True)
            ' Runs the DBUserPassword_IsCurrent procedure once the users have been rebuilt. Only
            ' its success or failure is checked.
            result = ProcessDBUserPassword(appDbService)
            If result.IsCriticalError Then
                Return result
            End If
        Else
            AddInfo("Processing Password Resets ...", True)
            ' Outside a deployment the job sends what is pending: password resets first (these can
            ' recreate logins), then email verification links, then two-factor setup emails.
            result = ProcessPasswordResets(appDbService, AddInfo, AddError)
            If result.IsCriticalError Then
                Return result
            End If

            AddInfo("Processing Email Address Verification Requests ...", True)
            result = ProcessEmailVerificationRequests(appDbService, AddInfo, AddError)
            If result.IsCriticalError Then
                Return result
            End If

            AddInfo("Processing Two Factor Authentication Setup Emails ...", True)
            result = ProcessTwoFactorSetupEmails(appDbService, AddInfo, AddError)
            If result.IsCriticalError Then
                Return result
            End If


        End If


        AddInfo("Checking for missing Users ...", True)
        ' Runs after login creation and resets, because CREATE USER ... FOR LOGIN fails when the
        ' "<namespace>_<user>" login does not exist. A failure here stops the chain.
        result = CreateMissingUsers(appDbService, AddWarning)


        If result.IsCriticalError Then
            Return result
        End If

        AddInfo("Adding all Role Memberships ...", True)
        ' Restores memberships now that every role and user created above exists, undoing the
        ' blanket drop done earlier in the chain.
        result = SQLRoleMemberAddAll(appDbService)


        If result.IsCriticalError Then
            Return result
        End If

        AddInfo("Updating permissions ...", True)
        ' Revoke lines from the permissions procedure are reported as warnings during a deployment
        ' and as info otherwise. Grant lines are reported as info in both cases.
        result = RevokeAndGrant(appDbService, AddInfo, AddWarning, isDeployment)


        If result.IsCriticalError Then
            Return result
        End If

        AddInfo("Checking Login Password Policy ...", True)
        ' Its result is returned as it stands, so whatever this last step reports is what the
        ' caller sees for a run that got this far.
        result = CheckLoginPasswordPolicy(appDbService, AddInfo)

        Return result

    End Function

#End Region

#Region "Process User"

    ''' <summary>
    ''' Builds the login name as "&lt;APPNAMESPACE&gt;_&lt;USERNAME&gt;". Example: namespace "Sales"
    ''' and user "jsmith" give login "Sales_jsmith" and database user "jsmith". The login is created
    ''' in master when it is missing and has its password replaced only when isResetLogin is set.
    ''' The database user is then dropped if present and recreated FOR that login with schema dbo.
    ''' Rows(0) assumes DBUser.Get returned a row for dbUserId.
    ''' </summary>
    Public Shared Function ProcessUser(dbUserId As Integer, ByRef appDBService As DAL.AppDBService, isResetLogin As Boolean, Optional password As String = Nothing) As Common.Structures.JobHelperResult

        Dim dbUserCacheItem As CacheItem = appDBService.DBUser.Get(dbUserId)

        If Not dbUserCacheItem.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(dbUserCacheItem.ExtendedErrorMessage)
        End If
        ' Only Nothing falls back to the stored TEMPORARYPASSWORD. An empty string passed in is
        ' used as the password itself.
        If password Is Nothing Then
            password = dbUserCacheItem.Data.Rows(0).Field(Of String)(DBUser.Fields.TEMPORARYPASSWORD)
        End If
        Dim userName As String = dbUserCacheItem.Data.Rows(0).Field(Of String)(DBUser.Fields.USERNAME)
        Dim isWebUser As Boolean = dbUserCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser.Fields.ISWEBUSER)

        Dim loginName As String = $"{appDBService.APPNAMESPACE}_{userName}"

        ' Logins are server-level objects, so they are handled on a second connection to master
        ' that reuses the app database's server and credentials. That connection is closed on each
        ' return path below.
        Dim masterDB As New AppDBService()
        masterDB.OpenConn(appDBService.DBConnection.AppDbCredentials.Server, "master", appDBService.DBConnection.AppDbCredentials.UserName, appDBService.DBConnection.AppDbCredentials.Password)

        ' The name goes inside an N'...' literal, so QuoteSqlText doubles any single quote.
        ' COLLATE DATABASE_DEFAULT makes the name comparison use the current database's default
        ' collation.
        Dim loginCacheItem As CacheItem = masterDB.ExecuteSqlSelect($"SELECT * FROM sys.sql_logins WHERE name COLLATE DATABASE_DEFAULT = N'{QuoteSqlText(loginName)}'")
        If Not loginCacheItem.Success Then
            masterDB.CloseConn()
            Return New GALROREN.Common.Structures.JobHelperResult(loginCacheItem.ExtendedErrorMessage)
        End If

        'create the login if it does not exist
        Dim loginProcResult As ProcResult
        ' An empty result means no login by that name, so it is created. CHECK_POLICY = OFF is
        ' added only when the connection is not Azure.
        If GeneralHelpers.IsEmpty(loginCacheItem.Data) Then
            loginProcResult = masterDB.ExecuteSqlCommand($"CREATE LOGIN {QuoteSqlName(loginName)} WITH PASSWORD = N'{QuoteSqlText(password)}'{If(masterDB.IsAzure, "", ", CHECK_POLICY = OFF")}", Nothing, True)
            If Not loginProcResult.Success Then
                masterDB.CloseConn()
                Return New GALROREN.Common.Structures.JobHelperResult($"Failed to create login for '{userName}': {loginProcResult.ErrorMessage}")
            End If
        ElseIf isResetLogin Then
            loginProcResult = masterDB.ExecuteSqlCommand($"ALTER LOGIN {QuoteSqlName(loginName)} WITH PASSWORD = N'{QuoteSqlText(password)}'", Nothing, True)
            If Not loginProcResult.Success Then
                masterDB.CloseConn()
                Return New GALROREN.Common.Structures.JobHelperResult($"Failed to alter login for '{userName}': {loginProcResult.ErrorMessage}")
            End If
        End If

        ' The master connection is not needed past this point. Everything below runs on the app
        ' database connection.
        masterDB.CloseConn()

        Dim userCacheItem As CacheItem = appDBService.ExecuteSqlSelect($"SELECT * FROM sys.database_principals WHERE name = N'{QuoteSqlText(userName)}'")
        If Not userCacheItem.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(userCacheItem.ExtendedErrorMessage)
        End If

        'drop the user if it does exist
        If GeneralHelpers.IsSingleRow(userCacheItem.Data) Then
            Dim procResult As ProcResult = appDBService.ExecuteSqlCommand($"DROP USER {QuoteSqlName(userName)}")
            If Not procResult.Success Then
                Return New GALROREN.Common.Structures.JobHelperResult(procResult.ExtendedErrorMessage)
            End If
        End If

        'create the user with required permissions
        Dim userProcResult As ProcResult = appDBService.ExecuteSqlCommand($"CREATE USER {QuoteSqlName(userName)} FOR LOGIN {QuoteSqlName(loginName)} WITH DEFAULT_SCHEMA = dbo")
        ' At this point the login may already have been created or altered in master even though
        ' the user creation failed.
        If Not userProcResult.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(userProcResult.ExtendedErrorMessage)
        End If
        ' A JobHelperResult built with no arguments is what the callers treat as success.
        Return New GALROREN.Common.Structures.JobHelperResult()
    End Function

#End Region


#Region "SQL Server Users"


    ''' <summary>
    ''' Loads users through DBUser_SQLServerList, passing isNotSystem straight through, and runs
    ''' ProcessUser on each without resetting logins. The loop stops at the first critical error, so
    ''' users after the failing one are not processed in that run.
    ''' </summary>
    Friend Shared Function ProcessAllSQLServerUsers(ByRef appDbService As DAL.AppDBService, Optional isNotSystem As Boolean = True) As GALROREN.Common.Structures.JobHelperResult
        Dim dbCacheItem As CacheItem = appDbService.DBUser_SQLServerList.Get(isNotSystem)
        If Not dbCacheItem.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(dbCacheItem.ExtendedErrorMessage)
        End If
        Dim dbUserList As DataTable = dbCacheItem.Data


        For Each dbUserRow As DataRow In dbUserList.Rows
            Dim result As Common.Structures.JobHelperResult = ProcessUser(dbUserRow.Field(Of Integer)(DBUser_SQLServerList.Fields.DBUSERID), appDbService, False)
            If result.IsCriticalError Then
                Return result
            End If
        Next

        Return New GALROREN.Common.Structures.JobHelperResult()
    End Function

#End Region

#Region "Role Processing"

    ''' <summary>
    ''' Handles invalid roles before missing ones, and both lists come from the data layer. roleName
    ''' goes through QuoteSqlName, so a "]" in a role name cannot end the bracketed identifier.
    ''' Empty lists do nothing. The first failed DROP or CREATE ends the method, and roles already
    ''' processed stay changed.
    ''' </summary>
    Private Shared Function ProcessAllRoles(ByRef appDbService As DAL.AppDBService) As GALROREN.Common.Structures.JobHelperResult

        Dim cacheItem As CacheItem = appDbService.DBUserRole_InvalidSQLRole.Get
        If Not cacheItem.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(cacheItem.ExtendedErrorMessage)
        End If
        Dim roleList As DataTable = cacheItem.Data

        Dim roleName As String
        For Each roleRow As DataRow In roleList.Rows
            roleName = roleRow.Field(Of String)(DBUserRole_InvalidSQLRole.Fields.SQLROLENAME)
            Dim procResult As ProcResult = appDbService.ExecuteSqlCommand($"DROP ROLE {QuoteSqlName(roleName)}")
            If Not procResult.Success Then
                Return New GALROREN.Common.Structures.JobHelperResult(procResult.ExtendedErrorMessage)
            End If
        Next

        Dim cacheItem2 As CacheItem = appDbService.DBUserRole_MissingSQLRole.Get
        If Not cacheItem2.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(cacheItem2.ExtendedErrorMessage)
        End If
        Dim roleList2 As DataTable = cacheItem2.Data

        For Each roleRow As DataRow In roleList2.Rows
            roleName = roleRow.Field(Of String)(DBUserRole_MissingSQLRole.Fields.SQLROLENAME)
            Dim procResult As ProcResult = appDbService.ExecuteSqlCommand($"CREATE ROLE {QuoteSqlName(roleName)}")
            If Not procResult.Success Then
                Return New GALROREN.Common.Structures.JobHelperResult(procResult.ExtendedErrorMessage)
            End If
        Next

        Return New GALROREN.Common.Structures.JobHelperResult()
    End Function
#End Region

#Region "Role Member Processing"

    ''' <summary>
    ''' Wraps SQLRoleMember_DropAll and turns a failed ProcResult into a critical JobHelperResult
    ''' carrying its extended error message.
    ''' </summary>
    Private Shared Function SQLRoleMemberDropAll(ByRef appDbService As DAL.AppDBService) As GALROREN.Common.Structures.JobHelperResult
        Dim result As ProcResult = appDbService.SQLRoleMember_DropAll.Execute
        If Not result.Success Then Return New GALROREN.Common.Structures.JobHelperResult(result.ExtendedErrorMessage)
        Return New GALROREN.Common.Structures.JobHelperResult()
    End Function

    ''' <summary>
    ''' The counterpart to SQLRoleMemberDropAll, run near the end of ProcessAllSecurity. The same
    ''' ProcResult-to-JobHelperResult conversion applies.
    ''' </summary>
    Private Shared Function SQLRoleMemberAddAll(ByRef appDbService As DAL.AppDBService) As GALROREN.Common.Structures.JobHelperResult
        Dim result As ProcResult = appDbService.SQLRoleMember_AddAll.Execute()
        If Not result.Success Then Return New GALROREN.Common.Structures.JobHelperResult(result.ExtendedErrorMessage)
        Return New GALROREN.Common.Structures.JobHelperResult()
    End Function

#End Region

#Region "Revoke and Grant"

    ''' <summary>
    ''' The procedure's information text is split into lines. Only lines starting with REVOKE or
    ''' GRANT, ignoring case, are reported, and any other line is dropped. Example: "GRANT SELECT ON
    ''' T TO R" + CRLF + "REVOKE EXECUTE ON P FROM R" gives one grant line and one revoke line. The
    ''' match is on the untrimmed line, so a line with leading spaces is not counted.
    ''' </summary>
    Private Shared Function RevokeAndGrant(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), Optional isDeployment As Boolean = False) As GALROREN.Common.Structures.JobHelperResult
        Dim result As ProcResult = appDbService.RevokeAndGrant.Execute()
        If Not result.Success Then Return New GALROREN.Common.Structures.JobHelperResult(result.ExtendedErrorMessage)
        If result.HasInformation Then
            ' vbCrLf comes first among the separators, so a CR LF pair splits as one break.
            ' RemoveEmptyEntries discards blank lines left by consecutive breaks.
            Dim lines As List(Of String) = result.InformationString.Split(New String() {vbCrLf, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).ToList
            Dim revokeList As List(Of String) = (From x As String In lines Where x.ToUpper.StartsWith("REVOKE")).ToList
            Dim grantList As List(Of String) = (From x As String In lines Where x.ToUpper.StartsWith("GRANT")).ToList
            If revokeList.Count > 0 Then
                If isDeployment Then
                    AddWarning(String.Join(vbCrLf, revokeList.ToArray))
                Else
                    AddInfo(String.Join(vbCrLf, revokeList.ToArray), True)
                End If
            End If
            If grantList.Count > 0 Then
                AddInfo(String.Join(vbCrLf, grantList.ToArray), True)
            End If
        End If

        Return New GALROREN.Common.Structures.JobHelperResult()
    End Function


#End Region

#Region "DB User Password"

    Private Shared Function ProcessDBUserPassword(ByRef appDbService As DAL.AppDBService) As GALROREN.Common.Structures.JobHelperResult
        ' Runs DBUserPassword_IsCurrent and reports only whether it failed. Nothing the procedure
        ' returns is read here.
        Dim result As ProcResult = appDbService.DBUserPassword_IsCurrent.Execute()
        If Not result.Success Then Return New GALROREN.Common.Structures.JobHelperResult(result.ExtendedErrorMessage)
        Return New GALROREN.Common.Structures.JobHelperResult()
    End Function

#End Region


#Region "Sql Logins"

    ''' <summary>
    ''' Finds this namespace's logins in master that still have is_policy_checked = 1 and turns
    ''' CHECK_POLICY off on each. The executed command text is reported through AddInfo. The first
    ''' failure closes master and returns. If no login matches, master is just opened and closed.
    ''' </summary>
    Private Shared Function CheckLoginPasswordPolicy(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean)) As GALROREN.Common.Structures.JobHelperResult
        Dim masterDB As New AppDBService()
        masterDB.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)

        ' LoginPrefixPattern escapes the namespace for LIKE ... ESCAPE '\'. Example: "sales_1"
        ' gives 'sales\_1\_%', which matches "sales_1_jsmith" but not "salesX1_jsmith". The
        ' namespace is lowercased first; whether case matters then depends on the collation.
        Dim loginCacheItem As CacheItem = masterDB.ExecuteSqlSelect($"SELECT Name As LoginName FROM sys.sql_logins WHERE is_policy_checked = 1" & $" AND name COLLATE DATABASE_DEFAULT LIKE ('{LoginPrefixPattern(appDbService.APPNAMESPACE.ToLower)}') ESCAPE '\'")
        If Not loginCacheItem.Success Then
            masterDB.CloseConn()
            Return New GALROREN.Common.Structures.JobHelperResult(loginCacheItem.ExtendedErrorMessage)
        End If

        For Each loginRow As DataRow In loginCacheItem.Data.Rows
            Dim loginName As String = loginRow.Field(Of String)("LoginName")
            Dim result As ProcResult = masterDB.ExecuteSqlCommand($"ALTER LOGIN {QuoteSqlName(loginName)} WITH CHECK_POLICY = OFF")

            If result.Success Then
                AddInfo(result.CommandText, False)
            Else
                masterDB.CloseConn()
                Return New GALROREN.Common.Structures.JobHelperResult($"Failed to disable login policy for '{loginName}': {result.ErrorMessage}")
            End If

        Next
        masterDB.CloseConn()
        Return New GALROREN.Common.Structures.JobHelperResult()
    End Function

#End Region

#Region "Unauthorized SQL Sessions"

    ''' <summary>
    ''' The ISUNAUTHORISEDALERTONLY setting picks the mode. In alert-only mode the job only logs and
    ''' emails administrators. Otherwise it also disables and drops the login, marks the user
    ''' unauthorised and emails the user. Failures of those per-user actions go to AddError and the
    ''' loop moves on. Only failures to load config, sessions or login sessions return early.
    ''' </summary>
    Private Shared Function ValidateSQLSessions(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), AddError As Action(Of String)) As GALROREN.Common.Structures.JobHelperResult
        Dim configCacheItem As CacheItem = APSV.DataLayer.Config.Get
        If Not configCacheItem.Success Then Return New GALROREN.Common.Structures.JobHelperResult(configCacheItem.UserErrorMessage)
        ' Config is expected to have exactly one row. A missing or duplicated row ends the method
        ' before any session is examined.
        If Not configCacheItem.IsSingleRow Then Return New GALROREN.Common.Structures.JobHelperResult(configCacheItem.SingleRowDataErrorMessage)
        Dim configRow As DataRow = configCacheItem.Data.Rows(0)
        Dim isUnauthorisedAlertOnly As Boolean = configRow.Field(Of Boolean)(Config.Fields.ISUNAUTHORISEDALERTONLY)
        Dim unauthorisedSessionCacheItem As CacheItem = APSV.DataLayer.UnauthorisedSession.Get
        If Not unauthorisedSessionCacheItem.Success Then Return New GALROREN.Common.Structures.JobHelperResult(unauthorisedSessionCacheItem.ExtendedErrorMessage)

        ' Sessions are grouped by DBUSERID, so a user with three rogue sessions gets one set of
        ' actions and one report listing all three.
        For Each distinctDBUserID In GeneralHelpers.DistinctValues(Of Nullable(Of Integer))(unauthorisedSessionCacheItem.Data, UnauthorisedSession.Fields.DBUSERID)
            Dim dvUnauthorisedSessionData As DataTable = GeneralHelpers.Filter(unauthorisedSessionCacheItem.Data, UnauthorisedSession.Fields.DBUSERID, distinctDBUserID)
            ' Fetches the user's authorised sessions so the report can show them next to the
            ' unauthorised ones.
            Dim loginSessionCacheItem As CacheItem = APSV.DataLayer.LoginSession.Get(distinctDBUserID)
            If Not loginSessionCacheItem.Success Then Return New GALROREN.Common.Structures.JobHelperResult(loginSessionCacheItem.ExtendedErrorMessage)

            ' Identity fields come from the first row of the group. Each row in the group shares
            ' the same DBUSERID.
            Dim loginName As String = dvUnauthorisedSessionData.Rows(0).Field(Of String)(UnauthorisedSession.Fields.LOGINNAME)
            Dim userName As String = dvUnauthorisedSessionData.Rows(0).Field(Of String)(UnauthorisedSession.Fields.USERNAME)
            Dim displayName As String = dvUnauthorisedSessionData.Rows(0).Field(Of String)(UnauthorisedSession.Fields.DISPLAYNAME)
            Dim emailAddress As String = dvUnauthorisedSessionData.Rows(0).Field(Of String)(UnauthorisedSession.Fields.EMAILADDRESS)
            Dim prefix As String
            If Not isUnauthorisedAlertOnly Then

                ' Uses its own master connection built from APSV.DataLayer's credentials. It is
                ' closed after the drop, whether or not the statements succeeded.
                Dim dropLoginDB As New AppDBService()
                dropLoginDB.OpenConn(APSV.DataLayer.DBConnection.AppDbCredentials.Server, "master", APSV.DataLayer.DBConnection.AppDbCredentials.UserName, APSV.DataLayer.DBConnection.AppDbCredentials.Password)
                ' DISABLE runs before DROP LOGIN, so the login refuses new connections even if the
                ' drop fails, as SQL Server's drop does while the login still has open sessions.
                Dim result As ProcResult = dropLoginDB.ExecuteSqlCommand($"ALTER LOGIN {QuoteSqlName(loginName)} DISABLE")
                If Not result.Success Then AddError(result.ExtendedErrorMessage)

                result = appDbService.DBUser_Unauthorised.Execute(distinctDBUserID)
                If Not result.Success Then AddError(result.ExtendedErrorMessage)
                result = dropLoginDB.ExecuteSqlCommand($"DROP LOGIN {QuoteSqlName(loginName)}")
                If Not result.Success Then AddError(result.ExtendedErrorMessage)
                dropLoginDB.CloseConn()

                'SendEmail that user has been made inactive
                Dim continueResult As GALROREN.Common.Structures.JobHelperResult = SendEmail_UnauthorisedUserAlert(displayName, emailAddress, userName, AddInfo)
                If continueResult.IsCriticalError Then AddError(continueResult.CriticalErrorMessage)
                prefix = "The following account has been made inactive due to unusual activity"

            Else
                prefix = "The following account has been associated with unusual activity"
            End If

            ' Builds a plain-text report for the error log. It lists each unauthorised session,
            ' then the count and details of authorised sessions. Nullable fields print as blank
            ' when empty.
            Dim message As New StringBuilder
            message.AppendLine($"{prefix}, i.e. accessing SQL Server Database not via {APSV.AppDisplayName}:")
            message.AppendLine()
            message.AppendLine($"Username: {userName}")
            message.AppendLine()
            message.AppendLine($"{dvUnauthorisedSessionData.Rows.Count} Unauthorised Non-{APSV.AppDisplayName} Session(s)")
            message.AppendLine()
            For Each unauthorisedSessionRow As DataRow In dvUnauthorisedSessionData.Rows
                message.AppendLine($"App: {unauthorisedSessionRow.Field(Of String)(UnauthorisedSession.Fields.APPNAME)}")
                message.AppendLine($"Machine: {unauthorisedSessionRow.Field(Of String)(UnauthorisedSession.Fields.MACHINENAME)}")
                message.AppendLine($"Login Date/Time: {unauthorisedSessionRow.Field(Of Date?)(UnauthorisedSession.Fields.LOGINDATETIME)}")
                message.AppendLine($"SessionID: {unauthorisedSessionRow.Field(Of Short?)(UnauthorisedSession.Fields.SQLSESSIONID)}")
                message.AppendLine($"ProcessID: {unauthorisedSessionRow.Field(Of Integer?)(UnauthorisedSession.Fields.PROCESSID)}")
                message.AppendLine()
            Next
            message.AppendLine()
            ' RowCount comes from the cache item, while the unauthorised count above comes from
            ' the filtered table's Rows.Count.
            message.AppendLine($"{loginSessionCacheItem.RowCount} Authorised {APSV.AppDisplayName} Session(s)")
            message.AppendLine()
            If GeneralHelpers.IsNotEmpty(loginSessionCacheItem.Data) Then
                For Each loginSessionRow As DataRow In loginSessionCacheItem.Data.Rows
                    message.AppendLine($"SessionID: {loginSessionRow.Field(Of Integer?)(LoginSession.Fields.SESSIONID)}")
                    message.AppendLine($"ProcessID: {loginSessionRow.Field(Of Integer?)(LoginSession.Fields.PROCESSID)}")
                    message.AppendLine($"Login Date/Time: {loginSessionRow.Field(Of DateTime?)(LoginSession.Fields.ADDEDDATETIME)}")
                    message.AppendLine()
                Next
            End If
            GeneralHelpers.LogError("Account Unauthorised", 26, Nothing, message.ToString)
            ' The administrator alert is sent in both modes. Its HTML version is built from the
            ' same two tables by SendEmail_UnauthorisedAdminAlert.
            Dim result2 As GALROREN.Common.Structures.JobHelperResult = SendEmail_UnauthorisedAdminAlert(userName, dvUnauthorisedSessionData, loginSessionCacheItem.Data)
            If result2.IsCriticalError Then AddError(result2.CriticalErrorMessage)
            ' Runs only when accounts are being made inactive, this time through APSV.DataLayer,
            ' and reports a failure without stopping.
            If Not isUnauthorisedAlertOnly Then
                Dim result3 As ProcResult = APSV.DataLayer.DBUser_Unauthorised.Execute(distinctDBUserID)
                If Not result3.Success Then AddError(result3.ExtendedErrorMessage)
            End If
        Next

        ' Returns success even when AddError was called in the loop, so callers only stop the
        ' chain for load failures.
        Return New GALROREN.Common.Structures.JobHelperResult()

    End Function


    ''' <summary>
    ''' Drops each database user that SQLUser_Invalid lists and reports each drop as info. The first
    ''' failure returns, and users dropped before it stay dropped.
    ''' </summary>
    Private Shared Function ClearInvalidUsers(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean)) As GALROREN.Common.Structures.JobHelperResult
        Dim userCacheItem As CacheItem = appDbService.SQLUser_Invalid.Get
        If Not userCacheItem.Success Then Return New GALROREN.Common.Structures.JobHelperResult(userCacheItem.ExtendedErrorMessage)
        Dim invalidDBUserList As DataTable = userCacheItem.Data
        Dim userName As String
        For Each userRow As DataRow In invalidDBUserList.Rows
            userName = userRow.Field(Of String)(SQLUser_Invalid.Fields.USERNAME)
            Dim procResult As ProcResult = appDbService.ExecuteSqlCommand($"DROP USER {QuoteSqlName(userName)}")
            If Not procResult.Success Then Return New GALROREN.Common.Structures.JobHelperResult(procResult.ExtendedErrorMessage)
            AddInfo($"Dropped inactive SQL User '{userName}'", False)
        Next
        Return New GALROREN.Common.Structures.JobHelperResult
    End Function


    ''' <summary>
    ''' For each user SQLUser_Missing lists, creates the database user FOR the login
    ''' "&lt;APPNAMESPACE&gt;_&lt;user&gt;" with schema dbo. Example: "jsmith" in namespace "Sales"
    ''' maps to login "Sales_jsmith". The warning is raised before the attempt. A missing login
    ''' makes CREATE USER fail, which stops the step.
    ''' </summary>
    Private Shared Function CreateMissingUsers(ByRef appDbService As DAL.AppDBService, AddWarning As Action(Of String)) As GALROREN.Common.Structures.JobHelperResult
        Dim userCacheItem As CacheItem = appDbService.SQLUser_Missing.Get
        If Not userCacheItem.Success Then Return New GALROREN.Common.Structures.JobHelperResult(userCacheItem.ExtendedErrorMessage)
        Dim missingDBUserList As DataTable = userCacheItem.Data
        Dim userName, loginName As String
        For Each userRow As DataRow In missingDBUserList.Rows
            userName = userRow.Field(Of String)(SQLUser_Missing.Fields.USERNAME)
            loginName = $"{appDbService.APPNAMESPACE}_{userName}"
            AddWarning($"The SQL User for '{userName}' does not exist, creating SQL User for Login '{loginName}' ...")
            Dim procResult As ProcResult = appDbService.ExecuteSqlCommand($"CREATE USER {QuoteSqlName(userName)} FOR LOGIN {QuoteSqlName(loginName)} WITH DEFAULT_SCHEMA = dbo")
            If Not procResult.Success Then Return New GALROREN.Common.Structures.JobHelperResult(procResult.ExtendedErrorMessage)
        Next
        Return New GALROREN.Common.Structures.JobHelperResult

    End Function

#End Region

    ''' <summary>
    ''' Web users get a reset-link email. Other users first have their login created or reset
    ''' through ProcessUser, using the stored temporary password, and then get that password by
    ''' email. For each user a forced log-out is recorded, and only then is the reset marked as
    ''' sent. The first failure returns, and users already handled stay handled.
    ''' </summary>
    Private Shared Function ProcessPasswordResets(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean), AddError As Action(Of String)) As GALROREN.Common.Structures.JobHelperResult
        Dim cacheItem As CacheItem = APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.Get
        If Not cacheItem.Success Then Return New GALROREN.Common.Structures.JobHelperResult(cacheItem.ExtendedErrorMessage)

        For Each dbUserRow As DataRow In cacheItem.Data.Rows
            Dim result As GALROREN.Common.Structures.JobHelperResult
            ' ISWEBUSER chooses between the link-based reset and the SQL login reset. Web users'
            ' SQL logins are not touched here.
            If dbUserRow.Field(Of Boolean)(DBUser_IsAllPasswordResetEmailPending.Fields.ISWEBUSER) Then
                result = SendEmail_WebPasswordReset(dbUserRow.Field(Of Integer)(DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID),
                                           dbUserRow.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.DISPLAYNAME),
                                           dbUserRow.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.EMAILADDRESS),
                                           dbUserRow.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.COMPOSITEUSERNAME),
                                           dbUserRow.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.VALIDATIONCODE),
                                           dbUserRow.Field(Of Boolean)(DBUser_IsAllPasswordResetEmailPending.Fields.ISWEBPASSWORDRESETREQUEST),
                                           AddInfo)
            Else
                ' A login failure returns before any email is sent or any log-out is recorded, so
                ' the row stays pending for a later run.
                result = ProcessUser(dbUserRow.Field(Of Integer)(DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID), appDbService, True)
                If result.IsCriticalError Then
                    Return result
                End If
                result = SendEmail_TemporaryPassword(dbUserRow.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.COMPOSITEUSERNAME),
                                           dbUserRow.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.DISPLAYNAME),
                                           dbUserRow.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.EMAILADDRESS),
                                           dbUserRow.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.TEMPORARYPASSWORD),
                                           AddInfo)
            End If

            ' Recorded before the email result is checked, so a failed email still leaves the user
            ' logged out while the reset stays pending.
            Dim result2 As ProcResult = APSV.DataLayer.DBUser_ForcedLogOutDateTime.Execute(dbUserRow.Field(Of Integer)(DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID), "Your password has been reset")
            If Not result2.Success Then
                Return New GALROREN.Common.Structures.JobHelperResult(result2.ExtendedErrorMessage)


            End If
            If result.IsCriticalError Then
                Return result


            End If
            ' Marking the reset as sent comes last, so a failure at any earlier step leaves the
            ' row in the pending list for the next run.
            Dim result3 As ProcResult = appDbService.DBUser_PasswordResetEmailSent.Execute(dbUserRow.Field(Of Integer)(DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID))
            If Not result3.Success Then
                Return New GALROREN.Common.Structures.JobHelperResult(result3.ExtendedErrorMessage)

            End If

        Next

        Return New GALROREN.Common.Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Sends each pending verification link, then marks that row as sent. The first email or update
    ''' failure returns, leaving that row and the ones after it pending.
    ''' </summary>
    Private Shared Function ProcessEmailVerificationRequests(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean), AddError As Action(Of String)) As GALROREN.Common.Structures.JobHelperResult
        Dim cacheItem As CacheItem = APSV.DataLayer.DBUser_IsVerifyEmailPending.Get
        If Not cacheItem.Success Then Return New GALROREN.Common.Structures.JobHelperResult(cacheItem.ExtendedErrorMessage)

        For Each dbUserRow As DataRow In cacheItem.Data.Rows
            Dim result As GALROREN.Common.Structures.JobHelperResult = SendEmail_Verify(dbUserRow.Field(Of Integer)(DBUser_IsVerifyEmailPending.Fields.DBUSERID), dbUserRow.Field(Of String)(DBUser_IsVerifyEmailPending.Fields.EMAILADDRESS), dbUserRow.Field(Of String)(DBUser_IsVerifyEmailPending.Fields.COMPOSITEUSERNAME), dbUserRow.Field(Of String)(DBUser_IsVerifyEmailPending.Fields.DISPLAYNAME), dbUserRow.Field(Of String)(DBUser_IsVerifyEmailPending.Fields.VALIDATIONCODE), dbUserRow.Field(Of Boolean)(DBUser_IsVerifyEmailPending.Fields.ISADMINSIGNUP), dbUserRow.Field(Of Boolean)(DBUser_IsVerifyEmailPending.Fields.ISEMAILADDRESSCHANGED), AddInfo)

            If result.IsCriticalError Then
                Return result
            End If
            Dim result2 As ProcResult = appDbService.DBUser_VerifyEmailSent.Execute(dbUserRow.Field(Of Integer)(DBUser_IsVerifyEmailPending.Fields.DBUSERID))
            If Not result2.Success Then
                Return New GALROREN.Common.Structures.JobHelperResult(result2.ExtendedErrorMessage)
            End If
        Next

        Return New GALROREN.Common.Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' SendEmail_TwoFactorAuthenicatorApp marks the email as sent itself, so this loop only sends
    ''' and reports. The user name and address are read only for the info message.
    ''' </summary>
    Private Shared Function ProcessTwoFactorSetupEmails(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean), AddError As Action(Of String)) As GALROREN.Common.Structures.JobHelperResult
        Dim cacheItem As CacheItem = APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.Get
        If Not cacheItem.Success Then Return New GALROREN.Common.Structures.JobHelperResult(cacheItem.ExtendedErrorMessage)

        For Each dbUserTwoFactorRow As DataRow In cacheItem.Data.Rows
            Dim dbUserID As Integer = dbUserTwoFactorRow.Field(Of Integer)(DBUser_IsTwoFactorAuthenticatorEmailPending.Fields.DBUSERID)
            Dim compositeUserName As String = dbUserTwoFactorRow.Field(Of String)(DBUser_IsTwoFactorAuthenticatorEmailPending.Fields.COMPOSITEUSERNAME)
            Dim emailAddress As String = dbUserTwoFactorRow.Field(Of String)(DBUser_IsTwoFactorAuthenticatorEmailPending.Fields.EMAILADDRESS)
            Dim result As GALROREN.Common.Structures.JobHelperResult = SendEmail_TwoFactorAuthenicatorApp(dbUserID)
            If result.IsCriticalError Then
                Return result
            End If

            AddInfo($"The two factor authentication setup for user {compositeUserName} has been emailed to {emailAddress}", False)
        Next

        Return New GALROREN.Common.Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Compares the non-system user list with this namespace's SQL logins in master, in lowercase
    ''' on both sides. Example: user "JSmith" in namespace "Sales" expects "sales_jsmith". When the
    ''' login is absent, a password reset is requested. Users who already have a reset pending are
    ''' skipped, so the same request is not filed again on each run.
    ''' </summary>
    Private Shared Function CheckForMissingLogins(ByRef appDbService As DAL.AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), AddError As Action(Of String)) As GALROREN.Common.Structures.JobHelperResult
        Dim dbCacheItem As CacheItem = appDbService.DBUser_SQLServerList.Get(True)
        If Not dbCacheItem.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(dbCacheItem.ExtendedErrorMessage)
        End If
        Dim dbUserList As DataTable = dbCacheItem.Data
        Dim appNamespace As String = appDbService.APPNAMESPACE.ToLower
        Dim masterDB As New AppDBService()
        masterDB.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)
        Dim loginCacheItem As CacheItem = masterDB.ExecuteSqlSelect($"SELECT Name As LoginName FROM sys.sql_logins WHERE type_desc = 'SQL_LOGIN'" & $" AND name COLLATE DATABASE_DEFAULT LIKE ('{appNamespace}_%')")
        ' The master connection is closed right after the query, before its success is checked,
        ' since nothing else here needs master.
        masterDB.CloseConn()
        If Not loginCacheItem.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(loginCacheItem.ExtendedErrorMessage)
        End If


        ' Contains on a List(Of String) is case-sensitive, which is why login names and the built
        ' names are both lowercased.
        Dim logins As List(Of String) = (From row As DataRow In loginCacheItem.Data Select row.Field(Of String)("LoginName").ToLower).ToList
        For Each dbUserRow As DataRow In dbUserList.Rows
            Dim userName As String = dbUserRow.Field(Of String)(DBUser_SQLServerList.Fields.USERNAME).ToLower
            Dim loginName As String = $"{appNamespace}_{userName}"
            If Not logins.Contains(loginName) AndAlso Not dbUserRow.Field(Of Boolean)(DBUser_SQLServerList.Fields.ISALLPASSWORDRESETEMAILPENDING) Then
                AddWarning($"The SQL Login for '{userName}' is missing, requesting Password Reset ... ")
                Dim result As ProcResult = appDbService.DBUser_AdminPasswordResetRequest.Execute(dbUserRow.Field(Of Integer)(DBUser_SQLServerList.Fields.DBUSERID), True)
                If Not result.Success Then
                    Return New GALROREN.Common.Structures.JobHelperResult(result.ExtendedErrorMessage)
                End If
            End If
        Next

        Return New GALROREN.Common.Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Expects sqlServerUserList to be non-null and lowercased, as ProcessAllSecurity supplies it.
    ''' Each prefixed login has "&lt;namespace&gt;_" removed, and the login is dropped when the rest
    ''' is not in the list. Example: "sales_jsmith" becomes "jsmith", and it is dropped if "jsmith"
    ''' is absent. Drops are reported as warnings, and the first failure closes master and returns.
    ''' </summary>
    Private Shared Function ClearInactiveLogins(ByRef appDbService As DAL.AppDBService, sqlServerUserList As List(Of String), AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String)) As GALROREN.Common.Structures.JobHelperResult
        Dim appNamespace As String = appDbService.APPNAMESPACE.ToLower
        Dim masterDB As New AppDBService()
        masterDB.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)
        Dim loginCacheItem As CacheItem = masterDB.ExecuteSqlSelect($"SELECT Name As LoginName FROM sys.sql_logins WHERE type_desc = 'SQL_LOGIN'" & $" AND name COLLATE DATABASE_DEFAULT LIKE ('{LoginPrefixPattern(appNamespace)}') ESCAPE '\'")
        If Not loginCacheItem.Success Then
            masterDB.CloseConn()
            Return New GALROREN.Common.Structures.JobHelperResult(loginCacheItem.ExtendedErrorMessage)
        End If

        Dim logins As List(Of String) = (From row As DataRow In loginCacheItem.Data Select row.Field(Of String)("LoginName").ToLower).ToList

        For Each loginName As String In logins
            ' appNamespace is already lowercased, matching the lowercased login names, so the
            ' prefix text is found for removal.
            If Not sqlServerUserList.Contains(loginName.Replace(appNamespace & "_", "")) Then
                Dim result As ProcResult = masterDB.ExecuteSqlCommand($"DROP LOGIN {QuoteSqlName(loginName)}")
                If result.Success Then
                    Dim message As String = $"Dropped inactive SQL Login '{loginName}'"
                    AddWarning(message)
                Else
                    masterDB.CloseConn()
                    Return New GALROREN.Common.Structures.JobHelperResult(result.ExtendedErrorMessage)
                End If

            End If
        Next
        masterDB.CloseConn()

        Return New GALROREN.Common.Structures.JobHelperResult
    End Function

    Private Shared Function QuoteSqlName(name As String) As String
        ' Wraps a name as a bracketed identifier and doubles any "]". Example: "a]b" becomes
        ' "[a]]b]". Nothing becomes "[]".
        Return "[" & If(name, "").Replace("]", "]]") & "]"
    End Function

    Private Shared Function QuoteSqlText(value As String) As String
        ' Makes text fit inside a quoted SQL literal by doubling single quotes. Example: "O'Neil"
        ' becomes "O''Neil". Nothing becomes an empty string.
        Return If(value, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' The LIKE pattern, quoted, of the logins named "&lt;appNamespace&gt;_...", for use with ESCAPE '\': the namespace's own
    ''' \ [ _ % match only themselves.
    ''' </summary>
    Private Shared Function LoginPrefixPattern(appNamespace As String) As String
        ' The backslash is escaped first. Otherwise the backslashes added for "[", "_" and "%"
        ' would be doubled again. Example: "a_b" gives "a\_b\_%".
        Return QuoteSqlText(appNamespace).Replace("\", "\\").Replace("[", "\[").Replace("_", "\_").Replace("%", "\%") & "\_%"
    End Function

#Region "HTTP calls to web service"
    ''' <summary>
    ''' Posts {"UserName": ...} to "passwordreset", resolved against url. By System.Uri rules, a
    ''' base URL must end in "/" for that segment to be appended rather than replace the last one.
    ''' An empty error body yields the reason phrase. Any other error body is read as ErrorResult.
    ''' Exceptions, including a body that is not valid JSON, become the generic reset message.
    ''' </summary>
    Public Shared Function PasswordReset(userName As String, url As String) As GALROREN.Common.Structures.JobHelperResult
        Try
            Using client = New HttpClient()
                'Passing service base url  
                client.BaseAddress = New Uri(url)

                Dim model = New PasswordResetModel() With {
                .UserName = userName}

                Dim request As HttpRequestMessage = New HttpRequestMessage(HttpMethod.Post, "passwordreset")
                request.Content = New StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(model, Newtonsoft.Json.Formatting.None), System.Text.Encoding.UTF8, "application/json")

                ' Blocks on the task. Transport failures surface here as exceptions and are
                ' handled by the Catch below.
                Dim response = client.SendAsync(request).Result

                If Not response.IsSuccessStatusCode Then
                    Dim responseError As String = response.Content.ReadAsStringAsync().Result

                    If String.IsNullOrEmpty(responseError) Then
                        Return New GALROREN.Common.Structures.JobHelperResult($"An error occurred while verifying your login: {response.ReasonPhrase}")

                    End If

                    Dim errorResult As GALROREN.Common.Helpers.SecurityHelper.ErrorResult = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ErrorResult)(responseError)
                    Return New GALROREN.Common.Structures.JobHelperResult(errorResult.ErrorMessage)


                End If

                Return New GALROREN.Common.Structures.JobHelperResult

            End Using


        Catch ex As Exception
            Return New GALROREN.Common.Structures.JobHelperResult($"An error occurred while resetting your password: {ex.Message}")
        End Try


    End Function

    Public Shared Function ChangeUserPassword(loginName As String, oldPassword As String, newPassword As String) As GALROREN.Common.Structures.JobHelperResult
        Try
            Using client = New HttpClient()
                'get the remote server info
                Dim cacheItem As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.RemoteServer.Get(DAL.Constants.Enums.RemoteServer.SecurityWebService)
                If Not cacheItem.Success Then Return New GALROREN.Common.Structures.JobHelperResult(cacheItem.UserErrorMessage)
                If Not cacheItem.IsSingleRow Then Return New GALROREN.Common.Structures.JobHelperResult(cacheItem.SingleRowUserDataErrorMessage)
                Dim serverName As String = cacheItem.Data.Rows(0).Field(Of String)(RemoteServer.Fields.SERVERNAME)
                Dim password As String = cacheItem.Data.Rows(0).Field(Of String)(RemoteServer.Fields.LOGINPASSWORD)
                Dim isSecure As Boolean = cacheItem.Data.Rows(0).Field(Of Boolean)(RemoteServer.Fields.ISSECURE)
                Dim port As Integer? = cacheItem.Data.Rows(0).Field(Of Integer?)(RemoteServer.Fields.PORT)
                Dim url As String = "http"
                If isSecure Then url &= "s"
                url &= "://"
                url &= serverName
                ' With PORT null, "port > 0" evaluates to Nothing, which If treats as False, so no
                ' port is added.
                If port > 0 Then
                    If port <> 80 Then url &= $":{port}"
                End If

                'Passing service base url  
                client.BaseAddress = New Uri(url)

                ' TryAddWithoutValidation lets the stored value go into the authorization header
                ' as-is, skipping the "scheme value" parsing a typed Authorization header would
                ' apply.
                client.DefaultRequestHeaders.TryAddWithoutValidation("authorization", password)

                Dim model = New PasswordChangeModel() With {
                .LoginName = loginName,
                .OldPassword = oldPassword,
                .NewPassword = newPassword
                }

                Dim request As HttpRequestMessage = New HttpRequestMessage(HttpMethod.Post, "passwordchange")
                request.Content = New StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(model, Newtonsoft.Json.Formatting.None), System.Text.Encoding.UTF8, "application/json")

                Dim response = client.SendAsync(request).Result

                If Not response.IsSuccessStatusCode Then
                    Dim responseError As String = response.Content.ReadAsStringAsync().Result

                    If String.IsNullOrEmpty(responseError) Then
                        Return New GALROREN.Common.Structures.JobHelperResult($"An error occurred while verifying your login: {response.ReasonPhrase}")

                    End If

                    Dim errorResult As GALROREN.Common.Helpers.SecurityHelper.ErrorResult = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ErrorResult)(responseError)
                    Return New GALROREN.Common.Structures.JobHelperResult(errorResult.ErrorMessage)


                End If

                Return New GALROREN.Common.Structures.JobHelperResult

            End Using


        Catch ex As Exception
            Return New GALROREN.Common.Structures.JobHelperResult(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The JSON error body the web service methods expect on non-success status codes. A body
    ''' without ErrorMessage deserializes with the message set to Nothing.
    ''' </summary>
    Public Structure ErrorResult
        Public Property ErrorMessage As String
    End Structure

    ''' <summary>
    ''' Serialized with Newtonsoft.Json using property names as keys, so renaming a property changes
    ''' the request the service receives.
    ''' </summary>
    Public Structure PasswordResetModel
        Public Property UserName As String
    End Structure
    ''' <summary>
    ''' Request body for "passwordchange". Its keys are LoginName, OldPassword and NewPassword, as
    ''' named here.
    ''' </summary>
    Public Structure PasswordChangeModel
        Public Property LoginName As String
        Public Property OldPassword As String
        Public Property NewPassword As String
    End Structure

    ''' <summary>
    ''' Sends the credentials, device name, optional two-factor values, trust flag and this
    ''' process's id to "VerifyLogin". On a success status it copies selected fields from the reply
    ''' into a new result with Success = True. Every failure path returns Success at its default,
    ''' False, with ErrorMessage set, so callers can test either one.
    ''' </summary>
    Public Shared Function VerifyLogin(userName As String, password As String, deviceName As String, url As String, Optional twoFactorTypeID As Integer? = Nothing, Optional twoFactorAccessCode As String = Nothing, Optional isTrustDevice As Boolean = False) As VerifyLoginResult


        Try

            Using client = New HttpClient()
                'Passing service base url  
                client.BaseAddress = New Uri(url)

                Dim model = New VerifyLoginModel() With {
                .UserName = userName,
                .Password = password,
                .DeviceName = deviceName,
                .TwoFactorTypeID = twoFactorTypeID,
                .TwoFactorAccessCode = twoFactorAccessCode,
                .IsTrustDevice = isTrustDevice,
                .ProcessID = Process.GetCurrentProcess.Id
                }

                Dim request As HttpRequestMessage = New HttpRequestMessage(HttpMethod.Post, "VerifyLogin")
                request.Content = New StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(model, Newtonsoft.Json.Formatting.None), System.Text.Encoding.UTF8, "application/json")

                Dim response = client.SendAsync(request).Result

                If Not response.IsSuccessStatusCode Then
                    Dim responseError As String = response.Content.ReadAsStringAsync().Result

                    If String.IsNullOrEmpty(responseError) Then
                        Return New VerifyLoginResult With {
                        .ErrorMessage = $"An error occurred while verifying your login: {response.ReasonPhrase}"
                        }

                    End If

                    Dim errorResult As GALROREN.Common.Helpers.SecurityHelper.ErrorResult = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ErrorResult)(responseError)
                    Return New VerifyLoginResult With {
                        .ErrorMessage = errorResult.ErrorMessage
                        }


                End If

                ' The server's own Success and ErrorMessage are not copied. A success status is
                ' enough for Success = True.
                Dim result = Newtonsoft.Json.JsonConvert.DeserializeObject(Of VerifyLoginResult)(response.Content.ReadAsStringAsync().Result)

                Return New VerifyLoginResult With {
                        .DBUserID = result.DBUserID,
                        .Success = True,
                        .IsTwoFactorAccessCodeRequired = result.IsTwoFactorAccessCodeRequired,
                        .IsTwoFactorAuthenticatorEmailSent = result.IsTwoFactorAuthenticatorEmailSent,
                        .DefaultTwoFactorTypeID = result.DefaultTwoFactorTypeID,
                        .TwoFactorExpiryDays = result.TwoFactorExpiryDays,
                        .MaskedEmailAddress = result.MaskedEmailAddress
                        }

            End Using

        Catch ex As Exception
            Return New VerifyLoginResult With {
                .ErrorMessage = $"An error occurred while verifying your login:{ControlChars.NewLine}{ControlChars.NewLine}{ex.Message}"
                }
        End Try

    End Function

    ''' <summary>
    ''' Doubles as the shape of the server's reply and as the value returned to callers. Success
    ''' stays False unless VerifyLogin sets it.
    ''' </summary>
    Public Structure VerifyLoginResult
        Public Property DBUserID As Integer?
        Public Property Success As Boolean
        Public Property DefaultTwoFactorTypeID As Integer?
        Public Property IsTwoFactorAccessCodeRequired As Boolean
        Public Property TwoFactorExpiryDays As Integer?
        Public Property IsTwoFactorAuthenticatorEmailSent As Boolean
        Public Property MaskedEmailAddress As String
        Public Property ErrorMessage As String
    End Structure

    ''' <summary>
    ''' Request body for "VerifyLogin". Null two-factor values are serialized as JSON nulls.
    ''' </summary>
    Public Structure VerifyLoginModel
        Public Property UserName As String
        Public Property Password As String
        Public Property TwoFactorTypeID As Integer?
        Public Property TwoFactorAccessCode As String
        Public Property ProcessID As Integer
        Public Property DeviceName As String
        Public Property IsTrustDevice As Boolean
    End Structure


    ''' <summary>
    ''' Posts the user id, version numbers and login time to "VerifySession". Non-success statuses
    ''' are not retried and turn into error text as in the other calls. Any exception, including one
    ''' from parsing an error body, leads to one retry after a wait. A second exception gives a
    ''' fixed "could not connect" message.
    ''' </summary>
    Public Shared Function VerifySession(securityWebServiceURL As String, dbUserID As Integer, majorVersion As Integer?, minorVersion As Integer?, buildVersion As Integer?, logInDateTime As DateTime?, Optional isRetry As Boolean = False) As GALROREN.Common.Structures.JobHelperResult
        Try
            Using client = New HttpClient()
                'Passing service base url  
                client.BaseAddress = New Uri(securityWebServiceURL)

                Dim model = New VerifySessionModel() With {
                .DBUserID = dbUserID,
                .MajorVersion = majorVersion,
                .MinorVersion = minorVersion,
                .BuildVersion = buildVersion,
                .LogInDateTime = logInDateTime
                }

                Dim request As HttpRequestMessage = New HttpRequestMessage(HttpMethod.Post, "VerifySession")
                request.Content = New StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(model, Newtonsoft.Json.Formatting.None), System.Text.Encoding.UTF8, "application/json")

                Dim response = client.SendAsync(request).Result

                If Not response.IsSuccessStatusCode Then
                    Dim responseError As String = response.Content.ReadAsStringAsync().Result

                    If String.IsNullOrEmpty(responseError) Then
                        Return New GALROREN.Common.Structures.JobHelperResult($"An error occurred while verifying your session: {response.ReasonPhrase}")

                    End If

                    Dim errorResult As GALROREN.Common.Helpers.SecurityHelper.ErrorResult = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ErrorResult)(responseError)
                    Return New GALROREN.Common.Structures.JobHelperResult(errorResult.ErrorMessage)


                End If

                Return New GALROREN.Common.Structures.JobHelperResult

            End Using


        Catch ex As Exception
            ' Worked case: the first call throws, waits 3000 ms, then calls again with isRetry =
            ' True. If that call throws too, this branch is skipped. At most two requests are
            ' made.
            If Not isRetry Then
                'we may not have been ready because the AppServer just restarted
                Threading.Thread.Sleep(3000)
                Return VerifySession(securityWebServiceURL, dbUserID, majorVersion, minorVersion, buildVersion, logInDateTime, True)
            End If

            Return New GALROREN.Common.Structures.JobHelperResult($"An error occurred while verifying your session: Could not connect to the Security Web Service")

        End Try
    End Function
    ''' <summary>
    ''' Same request pattern as VerifySession, posting only the user id to
    ''' "TwoFactorAuthenticatorRequest". There is no retry, and an exception's message is appended
    ''' to a fixed prefix.
    ''' </summary>
    Public Shared Function TwoFactorAuthenticatorRequest(dbUserID As Integer?, url As String) As GALROREN.Common.Structures.JobHelperResult
        Try
            Using client = New HttpClient()
                'Passing service base url  
                client.BaseAddress = New Uri(url)

                Dim model = New TwoFactorAuthenticatorRequestModel() With {
                .DBUserID = dbUserID
                }

                Dim request As HttpRequestMessage = New HttpRequestMessage(HttpMethod.Post, "TwoFactorAuthenticatorRequest")
                request.Content = New StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(model, Newtonsoft.Json.Formatting.None), System.Text.Encoding.UTF8, "application/json")

                Dim response = client.SendAsync(request).Result

                If Not response.IsSuccessStatusCode Then
                    Dim responseError As String = response.Content.ReadAsStringAsync().Result

                    If String.IsNullOrEmpty(responseError) Then
                        Return New GALROREN.Common.Structures.JobHelperResult($"An error occurred while verifying your login: {response.ReasonPhrase}")

                    End If

                    Dim errorResult As GALROREN.Common.Helpers.SecurityHelper.ErrorResult = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ErrorResult)(responseError)
                    Return New GALROREN.Common.Structures.JobHelperResult(errorResult.ErrorMessage)


                End If



                Return New GALROREN.Common.Structures.JobHelperResult

            End Using


        Catch ex As Exception
            Return New GALROREN.Common.Structures.JobHelperResult($"An error occurred while requesting an Authenticator App Setup Email: {ex.Message}")
        End Try

    End Function
    ''' <summary>
    ''' Posts the user id to "TwoFactorAccessCodeRequest". Error handling matches
    ''' TwoFactorAuthenticatorRequest.
    ''' </summary>
    Public Shared Function TwoFactorAccessCodeRequest(dbUserID As Integer?, url As String) As GALROREN.Common.Structures.JobHelperResult
        Try
            Using client = New HttpClient()
                'Passing service base url  
                client.BaseAddress = New Uri(url)

                Dim model = New TwoFactorAccessCodeRequestModel() With {
                .DBUserID = dbUserID
                }

                Dim request As HttpRequestMessage = New HttpRequestMessage(HttpMethod.Post, "TwoFactorAccessCodeRequest")
                request.Content = New StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(model, Newtonsoft.Json.Formatting.None), System.Text.Encoding.UTF8, "application/json")

                Dim response = client.SendAsync(request).Result

                If Not response.IsSuccessStatusCode Then
                    Dim responseError As String = response.Content.ReadAsStringAsync().Result

                    If String.IsNullOrEmpty(responseError) Then
                        Return New GALROREN.Common.Structures.JobHelperResult($"An error occurred while verifying your login: {response.ReasonPhrase}")

                    End If

                    Dim errorResult As GALROREN.Common.Helpers.SecurityHelper.ErrorResult = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ErrorResult)(responseError)
                    Return New GALROREN.Common.Structures.JobHelperResult(errorResult.ErrorMessage)


                End If



                Return New GALROREN.Common.Structures.JobHelperResult

            End Using


        Catch ex As Exception
            Return New GALROREN.Common.Structures.JobHelperResult($"An error occurred while requesting an Access Code: {ex.Message}")
        End Try

    End Function



    Public Structure TwoFactorAuthenticatorRequestModel
        Public Property DBUserID As Integer?
    End Structure
    Public Structure TwoFactorAccessCodeRequestModel
        Public Property DBUserID As Integer?
    End Structure
    ''' <summary>
    ''' VerifySession's request body. All members are nullable, so missing version parts go out as
    ''' JSON nulls.
    ''' </summary>
    Public Structure VerifySessionModel
        Public Property DBUserID As Integer?
        Public Property MajorVersion As Integer?
        Public Property MinorVersion As Integer?
        Public Property BuildVersion As Integer?
        Public Property LogInDateTime As DateTime?
    End Structure

    ''' <summary>
    ''' Holds the authenticator setup as PNG bytes and as the data URL the library returns. A
    ''' non-Nothing ErrorMessage is how callers detect failure, in which case the other fields are
    ''' unset.
    ''' </summary>
    Public Structure TwoFactorSetupInfo
        Public Property QRCode As Byte()
        Public Property QRCodeBase64 As String
        Public Property ManualEntryKey As String
        Public Property ErrorMessage As String
    End Structure

    ''' <summary>
    ''' The label shown in the authenticator app is the web app's display name for web users and the
    ''' app's display name otherwise. When the database name differs from AppNamespace, ignoring
    ''' case, the database name is added. Example: AppNamespace "SALES" and database "sales_test"
    ''' give "&lt;name&gt; - SALES_TEST". The account title is the composite user name.
    ''' </summary>
    Public Shared Function GetTwoFactorSetup(dbUserID As Integer?) As TwoFactorSetupInfo
        Dim twoFactorSecretKey As String = GetTwoFactorSecretKey(dbUserID)
        If twoFactorSecretKey Is Nothing Then Return New TwoFactorSetupInfo With {.ErrorMessage = $"An error occurred while retrieving Two Factor Authentication Setup Code: Two Factor Secret Key is not configured"}
        Dim cacheItem As CacheItem = APSV.DataLayer.DBUser.Get(dbUserID)
        If Not cacheItem.Success Then Return New TwoFactorSetupInfo With {.ErrorMessage = cacheItem.UserErrorMessage}
        If Not cacheItem.IsSingleRow Then Return New TwoFactorSetupInfo With {.ErrorMessage = cacheItem.SingleRowDataErrorMessage}
        Dim dbUserRow As DataRow = cacheItem.Data.Rows(0)
        Dim userTypeName As String = If(dbUserRow.Field(Of Boolean)(DBUser.Fields.ISWEBUSER), APSV.WebAppDisplayName(dbUserID), APSV.AppDisplayName)
        Dim appNameSpace As String = APSV.DataLayer.DBConnection.AppDbCredentials.Database.ToUpper

        If APSV.AppNamespace.ToUpper <> appNameSpace Then
            userTypeName &= $" - {appNameSpace}"
        End If
        Dim result = New TwoFactorAuthenticator().GenerateSetupCode(userTypeName, dbUserRow.Field(Of String)(DBUser.Fields.COMPOSITEUSERNAME), twoFactorSecretKey, False, 3)
        If result Is Nothing Then Return New TwoFactorSetupInfo With {.ErrorMessage = $"An error occurred while retrieving Two Factor Authentication Setup Code"}
        ' The "data:image/png;base64," prefix is removed before decoding, so QRCode holds raw PNG
        ' bytes ready to attach to an email.
        Return New TwoFactorSetupInfo With {.QRCodeBase64 = result.QrCodeSetupImageUrl,
                                            .QRCode = Convert.FromBase64String(result.QrCodeSetupImageUrl.Replace("data:image/png;base64,", "")),
                                            .ManualEntryKey = result.ManualEntryKey
                                           }
    End Function

    ''' <summary>
    ''' Type 2 checks the code as an authenticator-app PIN, with spaces removed, so "123 456" is
    ''' checked as "123456". Type 1 passes the code to the DBUser_TwoFactorAccessCode procedure, and
    ''' its failure becomes the message. Any other value, including Nothing (where "= 2" is not
    ''' True), returns an error. For type 2 the code must not be Nothing.
    ''' </summary>
    Public Shared Function ValidateTwoFactorAccessCode(twoFactorTypeID As Integer?, dbUserID As Integer?, twoFactorAccessCode As String) As GALROREN.Common.Structures.JobHelperResult
        Dim errorMessageTitle As String = "Two Factor Authentication failed"
        If twoFactorTypeID = 2 Then
            Dim twoFactorSecretKey As String = GetTwoFactorSecretKey(dbUserID)
            If twoFactorSecretKey Is Nothing Then Return New GALROREN.Common.Structures.JobHelperResult($"{errorMessageTitle}: Two Factor Secret Key is not configured")
            If Not New TwoFactorAuthenticator().ValidateTwoFactorPIN(twoFactorSecretKey, twoFactorAccessCode.Replace(" ", ""), False) Then Return New GALROREN.Common.Structures.JobHelperResult($"The Authenticator Access Code is incorrect")

        ElseIf twoFactorTypeID = 1 Then

            Dim procResult As ProcResult = APSV.DataLayer.DBUser_TwoFactorAccessCode.Execute(dbUserID, twoFactorAccessCode, dbUserID)
            If Not procResult.Success Then Return New GALROREN.Common.Structures.JobHelperResult(procResult.UserErrorMessage(errorMessageTitle))
        Else
            Return New GALROREN.Common.Structures.JobHelperResult($"Two Factor Authentication could not be validated, please select a Two Factor Autentication Type")

        End If
        Return New GALROREN.Common.Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Returns Nothing when no id is given, when the user cannot be loaded, or when the stored key
    ''' is null. Callers turn Nothing into a "not configured" error. Rows(0) assumes a successful
    ''' load holds at least one row.
    ''' </summary>
    Private Shared Function GetTwoFactorSecretKey(dbUserID As Integer?) As String
        If Not dbUserID.HasValue Then Return Nothing
        Dim cacheItem As CacheItem = APSV.DataLayer.DBUser.Get(dbUserID)
        If Not cacheItem.Success Then
            Return Nothing
        End If
        Dim dbUserRow As DataRow = cacheItem.Data.Rows(0)
        Return dbUserRow.Field(Of String)(DBUser.Fields.TWOFACTORSECRETKEY)
    End Function
#End Region

#Region "Send Email Methods"
    ''' <summary>
    ''' Emails the composite user name and temporary password in an HTML body. Success is reported
    ''' through AddInfo only after the send succeeds, and a failed send returns its critical result
    ''' unchanged.
    ''' </summary>
    Public Shared Function SendEmail_TemporaryPassword(compositeUserName As String,
                                                       displayName As String, emailAddress As String, temporaryPassword As String, AddInfo As Action(Of String, Boolean)) As GALROREN.Common.Structures.JobHelperResult

        Dim eh As New EmailHelper
        eh.Subject = "Your " & APSV.AppDisplayName & " login details"
        eh.Body = "<p><font face='Arial' size='2'>" &
                       String.Format("Please log in to <b>{0}</b> with your username and this temporary password. You will be required to change your password on first login.</p>", APSV.AppDisplayName) &
                       "<p>Your login details are:</p><ul>" &
                       String.Format("<li>Username: {0}</li>", compositeUserName) &
                       String.Format("<li>Password: {0}</li>", temporaryPassword) &
                       "</ul></font>"

        eh.AddRecipient(emailAddress, displayName)
        Dim result As GALROREN.Common.Structures.JobHelperResult = eh.Send(True)
        If result.IsCriticalError Then
            Return result
        End If
        AddInfo($"The temporary password for user {compositeUserName} has been emailed to {emailAddress}", False)
        Return New GALROREN.Common.Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' The link is WebHelper.BaseAddress +
    ''' "/base/VerifyPasswordReset?u=&lt;user&gt;&amp;v=&lt;code&gt;", with the user name
    ''' URL-encoded, so "j smith" becomes "j+smith". The "ignore this message" line appears only
    ''' when isWebPasswordResetRequest is set.
    ''' </summary>
    Public Shared Function SendEmail_WebPasswordReset(dbUserID As Integer, displayName As String, emailAddress As String, compositeUserName As String, validationCode As String, isWebPasswordResetRequest As Boolean, AddInfo As Action(Of String, Boolean)) As GALROREN.Common.Structures.JobHelperResult
        Dim userTypeName As String = APSV.WebAppDisplayName(dbUserID)
        Dim url As String = $"{WebHelper.BaseAddress}/base/VerifyPasswordReset?u={System.Web.HttpUtility.UrlEncode(compositeUserName)}&v={validationCode}"

        Dim eh As New EmailHelper
        eh.Subject = $"Your {userTypeName} password reset request"
        eh.Body = "<p><font face='Arial' size='2'>" &
                       $"<p>{displayName},</p>" &
                       $"You can reset your {userTypeName} password by clicking the link below:</p>" &
                       $"<p><a href=""{url}"">{url}</a></p>" &
                       "<p>(If you cannot click this link, please copy and paste it into your browser's address bar.)</p>" &
                       If(isWebPasswordResetRequest, $"<p>If you didn’t ask to change your {userTypeName} password, please ignore this message.</p>", "") &
                       "<p>Thanks,</p>" &
                       $"<p>The {userTypeName} team</p>" &
                       "</font>"
        eh.AddRecipient(emailAddress, displayName)
        Dim result As GALROREN.Common.Structures.JobHelperResult = eh.Send(True)
        If result.IsCriticalError Then
            Return result
        End If
        AddInfo($"The password reset link for user {compositeUserName} has been emailed to {emailAddress}", False)
        Return New GALROREN.Common.Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' The intro follows a fixed precedence: admin sign-up, then changed address, then ordinary
    ''' sign-up. Example: isAdminSignup = True with isEmailAddressChanged = True still gets the
    ''' welcome text and the user name. Admin sign-ups also omit the "haven't signed up" line. The
    ''' link has the same form as the reset link but points to VerifyEmail.
    ''' </summary>
    Public Shared Function SendEmail_Verify(dbUserID As Integer, emailAddress As String, compositeUserName As String, displayName As String, validationCode As String, isAdminSignup As Boolean, isEmailAddressChanged As Boolean, AddInfo As Action(Of String, Boolean)) As GALROREN.Common.Structures.JobHelperResult
        Dim userTypeName As String = APSV.WebAppDisplayName(dbUserID)
        Dim url As String = $"{WebHelper.BaseAddress}/base/VerifyEmail?u={System.Web.HttpUtility.UrlEncode(compositeUserName)}&v={validationCode}"

        Dim intro As String
        If isAdminSignup Then
            intro = $"<p>Welcome to {userTypeName}.</p>"
            intro &= $"<p>Your username is {compositeUserName}.</p>"
            intro &= "<p>You can set your password by clicking the link below:</p>"
        ElseIf isEmailAddressChanged Then
            intro = $"<p>Your {userTypeName} email address has been updated. Click this link to verify your account:</p>"
        Else
            intro = $"<p>Thanks for signing up to {userTypeName}. Click this link to verify your account:</p>"
        End If

        Dim eh As New EmailHelper
        eh.Subject = $"Verify your {userTypeName} account"
        eh.Body = "<p><font face='Arial' size='2'>" &
                       $"<p>{displayName},</p>" &
                       $"{intro}" &
                       $"<p><a href=""{url}"">{url}</a></p>" &
                       "<p>(If you cannot click this link, please copy and paste it into your browser's address bar.)</p>" &
                       $"<p>If you have already verified your account, please log in at <a href=""{WebHelper.BaseAddress}"">{WebHelper.BaseAddress}</a></p>" &
                       $"{ If(isAdminSignup, "", $"<p>If you haven't signed up to {userTypeName}, please ignore this message.</p>")}" &
                       "<p>Thanks,</p>" &
                       $"<p>The {userTypeName} team</p>" &
                       "</font>"
        eh.AddRecipient(emailAddress, displayName)
        Dim result As GALROREN.Common.Structures.JobHelperResult = eh.Send(True)
        If result.IsCriticalError Then
            Return result
        End If
        AddInfo($"The email verification link for user {compositeUserName} has been emailed to {emailAddress}", False)
        Return New GALROREN.Common.Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Loads the user and a single Config row, then builds the setup through GetTwoFactorSetup and
    ''' mails it with the QR code attached as QR.png. Only after a successful send is the email
    ''' marked as sent, so a failed send leaves it pending. Failures before the send carry
    ''' entityName as context.
    ''' </summary>
    Public Shared Function SendEmail_TwoFactorAuthenicatorApp(dbUserID As Integer?) As Common.Structures.JobHelperResult
        Dim entityName As String = $"An error occurred while requesting a Two Factor Authenticator App setup email"
        Dim cacheItem As CacheItem = APSV.DataLayer.DBUser.Get(dbUserID)
        If Not cacheItem.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(cacheItem.UserErrorMessage, Nothing, False, Nothing, entityName)
        End If
        If Not cacheItem.IsSingleRow Then
            Return New GALROREN.Common.Structures.JobHelperResult(cacheItem.SingleRowDataErrorMessage, Nothing, False, Nothing, entityName)
        End If
        Dim compositeUserName As String = cacheItem.Data.Rows(0).Field(Of String)(DBUser.Fields.COMPOSITEUSERNAME)
        Dim displayName As String = cacheItem.Data.Rows(0).Field(Of String)(DBUser.Fields.DISPLAYNAME)
        Dim emailAddress As String = cacheItem.Data.Rows(0).Field(Of String)(DBUser.Fields.EMAILADDRESS)


        Dim cacheItem2 As CacheItem = APSV.DataLayer.Config.Get
        If Not cacheItem2.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(cacheItem2.UserErrorMessage, Nothing, False, Nothing, entityName)
        End If
        If Not cacheItem2.IsSingleRow Then
            Return New GALROREN.Common.Structures.JobHelperResult(cacheItem2.SingleRowDataErrorMessage, Nothing, False, Nothing, entityName)
        End If

        Dim userTypeName As String = If(cacheItem.Data.Rows(0).Field(Of Boolean)(DBUser.Fields.ISWEBUSER), APSV.WebAppDisplayName(dbUserID), APSV.AppDisplayName)

        Dim twoFactorSetupInfo As TwoFactorSetupInfo = GetTwoFactorSetup(dbUserID)

        ' GetTwoFactorSetup reports failure through ErrorMessage rather than an exception. This is
        ' the only check before QRCode is used.
        If twoFactorSetupInfo.ErrorMessage IsNot Nothing Then Return New GALROREN.Common.Structures.JobHelperResult(twoFactorSetupInfo.ErrorMessage)

        Dim eh As New EmailHelper()

        eh.Subject = $"{userTypeName} Two Factor Authentication Setup"
        eh.Body = "<p><font face='Arial' size='2'>" &
                       $"<p>{displayName},</p>" &
                       $"<p>Two factor authentication has been enabled on your {userTypeName} account.</p>" &
                       $"<p>You can set this up by opening your chosen authenticator app (e.g. {APSV.AuthenticatorAppName}) and adding a new account using the attached QR code.</p>" &
                       "<p>If you are unable to scan the QR code, you can copy and paste the code below:</p>" &
                       $"<p>{twoFactorSetupInfo.ManualEntryKey}</p>" &
                       "</font>"

        eh.AddAttachment("QR.png", twoFactorSetupInfo.QRCode)

        eh.AddRecipient(emailAddress, displayName)

        Dim result As GALROREN.Common.Structures.JobHelperResult = eh.Send(True)

        If result.IsCriticalError Then
            Return New GALROREN.Common.Structures.JobHelperResult(result, entityName)


        End If

        Dim result2 As ProcResult = APSV.DataLayer.DBUser_TwoFactorAuthenticatorEmailSent.Execute(dbUserID)

        If Not result2.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(result2.ExtendedErrorMessage)
        End If

        Return New GALROREN.Common.Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' The access-code procedure runs first. The user row is read afterwards, so the code emailed
    ''' is whatever the procedure left stored in TWOFACTORACCESSCODE. The expiry minutes come from
    ''' Config, and a null value prints as blank in the body. Each failure carries entityName, and
    ''' the procedure failure also carries defaultUserMessage.
    ''' </summary>
    Public Shared Function SendEmail_TwoFactorAccessCodeRequest(dbUserID As Integer?) As Common.Structures.JobHelperResult

        Dim entityName As String = "An error occurred while requesting an access code"
        Dim defaultUserMessage As String = "Your access code could not be sent"
        Dim procResult As ProcResult = APSV.DataLayer.DBUser_TwoFactorAccessCodeRequest.Execute(dbUserID)
        If Not procResult.Success Then
            Return New GALROREN.Common.Structures.JobHelperResult(procResult, entityName, defaultUserMessage)

        End If

        Dim cacheItem As CacheItem = APSV.DataLayer.DBUser.Get(dbUserID)

        If Not cacheItem.Success Then Return New GALROREN.Common.Structures.JobHelperResult(cacheItem, False, False, entityName)

        If Not cacheItem.IsSingleRow Then Return New GALROREN.Common.Structures.JobHelperResult(cacheItem, True, False, entityName)

        Dim isWebUser As Boolean = cacheItem.Data.Rows(0).Field(Of Boolean)(DBUser.Fields.ISWEBUSER)
        Dim displayName As String = cacheItem.Data.Rows(0).Field(Of String)(DBUser.Fields.DISPLAYNAME)
        Dim emailAddress As String = cacheItem.Data.Rows(0).Field(Of String)(DBUser.Fields.EMAILADDRESS)
        Dim twoFactorAccessCode As String = cacheItem.Data.Rows(0).Field(Of String)(DBUser.Fields.TWOFACTORACCESSCODE)

        Dim cacheItem2 As CacheItem = APSV.DataLayer.Config.Get

        If Not cacheItem2.Success Then Return New GALROREN.Common.Structures.JobHelperResult(cacheItem2, False, False, entityName)

        If Not cacheItem2.IsSingleRow Then Return New GALROREN.Common.Structures.JobHelperResult(cacheItem2, True, False, entityName)

        Dim minutes As Integer? = cacheItem2.Data.Rows(0).Field(Of Integer?)(Config.Fields.TWOFACTORACCESSCODEEXPIRYMINS)
        Dim userTypeName As String = If(isWebUser, APSV.WebAppDisplayName(dbUserID), APSV.AppDisplayName)

        Dim eh As New EmailHelper()

        eh.Subject = $"{userTypeName} Access Code"
        eh.Body = "<p><font face='Arial' size='2'>" &
                       $"<p>{displayName},</p>" &
                       $"<p>Please log in using the following access code:</p>" &
                       $"<p><font face='Arial' size='4'><b>{twoFactorAccessCode}</b></font></p>" &
                       $"<p>This code will expire in {minutes} minutes.</p>" &
                       "</font>"

        eh.AddRecipient(emailAddress, displayName)

        Dim result As GALROREN.Common.Structures.JobHelperResult = eh.Send(True)

        If result.IsCriticalError Then
            Return New GALROREN.Common.Structures.JobHelperResult(result, entityName)

        End If

        Return New GALROREN.Common.Structures.JobHelperResult

    End Function


    ''' <summary>
    ''' Tells the user the account was made inactive. AddInfo is called only after a successful
    ''' send. A failed send returns its result, which ValidateSQLSessions reports without stopping.
    ''' </summary>
    Public Shared Function SendEmail_UnauthorisedUserAlert(displayName As String, emailAddress As String, userName As String, AddInfo As Action(Of String, Boolean)) As GALROREN.Common.Structures.JobHelperResult

        Dim eh As New EmailHelper
        eh.Subject = $"Your {APSV.AppDisplayName} account has been made inactive"
        eh.Body = "<p><font face='Arial' size='2'>" &
                  $"<p>{displayName},</p>" &
                  $"<p>Your {APSV.AppDisplayName} account has been made inactive due to unusual activity.</p>" &
                  "<p>Please contact your administrator to reactivate your account.</p>" &
                  "<p>Thanks,</p>" &
                  $"<p>The {APSV.AppDisplayName} team</p>" &
                  "</font>"

        eh.AddRecipient(emailAddress, displayName)
        Dim result As GALROREN.Common.Structures.JobHelperResult = eh.Send(True)
        If result.IsCriticalError Then
            Return result
        End If
        AddInfo($"The unauthorised account notification email for user {userName} has been emailed to {emailAddress}", False)

        Return New GALROREN.Common.Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Builds the HTML counterpart of the ValidateSQLSessions log text. The user name, app and
    ''' machine values are HTML-encoded. The authorised-session table is added only when that data
    ''' has rows, while its count line is always present. The email goes to APSV.AlertEmailAddress,
    ''' and the send result is returned directly without an info message.
    ''' </summary>
    Public Shared Function SendEmail_UnauthorisedAdminAlert(userName As String, unauthorisedSessionData As DataTable, loginSessionData As DataTable) As GALROREN.Common.Structures.JobHelperResult
        Dim message As New StringBuilder
        message.Append($"<p>The following account has been unauthorised due to unusual activity, i.e. accessing SQL Server Database not via {APSV.AppDisplayName}:</p>" &
                       "<ul>" &
                       $"{vbTab}<li>Username: {System.Web.HttpUtility.HtmlEncode(userName)}</li>" &
                       "</ul>")
        message.Append($"<p style=""font-size:8pt;font-weight:700;"">{unauthorisedSessionData.Rows.Count} Unauthorised Non-{APSV.AppDisplayName} Session(s)</p>" &
                       "<table style=""font-size:8pt; font-family:Arial; border-spacing:20px;"">" &
                       vbTab & "<tr>" &
                       vbTab & vbTab & "<th style=""text-align: left"">App</th>" &
                       vbTab & vbTab & "<th style=""text-align: left"">Machine</th>" &
                       vbTab & vbTab & "<th style=""text-align: left"">Login Date/Time</th>" &
                       vbTab & vbTab & "<th style=""text-align: left"">SessionID</th>" &
                       vbTab & vbTab & "<th style=""text-align: left"">ProcessID</th>" &
                       vbTab & "</tr>")
        For Each unauthorisedSessionRow As DataRow In unauthorisedSessionData.Rows
            message.Append($"<tr>" &
                       $"<td>{System.Web.HttpUtility.HtmlEncode(unauthorisedSessionRow.Field(Of String)(UnauthorisedSession.Fields.APPNAME))}</td>" &
                       $"<td>{System.Web.HttpUtility.HtmlEncode(unauthorisedSessionRow.Field(Of String)(UnauthorisedSession.Fields.MACHINENAME))}</td>" &
                       $"<td>{unauthorisedSessionRow.Field(Of Date?)(UnauthorisedSession.Fields.LOGINDATETIME)}</td>" &
                       $"<td>{unauthorisedSessionRow.Field(Of Short?)(UnauthorisedSession.Fields.SQLSESSIONID)}</td>" &
                       $"<td>{unauthorisedSessionRow.Field(Of Integer?)(UnauthorisedSession.Fields.PROCESSID)}</td>" &
                       $"</tr>")
        Next
        message.Append("</table>")
        message.Append("<br>")
        message.Append($"<p style=""font-size:8pt;font-weight:700;"">{loginSessionData.Rows.Count} Authorised {APSV.AppDisplayName} Session(s)</p>")

        ' With no authorised sessions, only the "0 Authorised ... Session(s)" line appears, and no
        ' empty table with headers is emitted.
        If GeneralHelpers.IsNotEmpty(loginSessionData) Then
            message.Append("<table style=""font-size:8pt; font-family:Arial; border-spacing:20px;"">" &
                           vbTab & "<tr>" &
                           vbTab & vbTab & "<th style=""text-align: left"">SessionID</th>" &
                           vbTab & vbTab & "<th style=""text-align: left"">ProcessID</th>" &
                           vbTab & vbTab & "<th style=""text-align: left"">Login Date/Time</th>" &
                           vbTab & "</tr>")
            For Each loginSessionRow As DataRow In loginSessionData.Rows
                message.Append($"<tr>" &
                           $"<td>{loginSessionRow.Field(Of Integer?)(LoginSession.Fields.SESSIONID)}</td>" &
                           $"<td>{loginSessionRow.Field(Of Integer?)(LoginSession.Fields.PROCESSID)}</td>" &
                           $"<td>{loginSessionRow.Field(Of DateTime?)(LoginSession.Fields.ADDEDDATETIME)}</td>" &
                           $"</tr>")
            Next
            message.Append("</table>")
        End If

        Dim eh As New EmailHelper

        ' The subject uses the raw user name. HTML encoding applies only inside the body.
        eh.Subject = $"Unauthorised due to unusual activity - {userName}"
        eh.Body = message.ToString
        eh.AddRecipient(APSV.AlertEmailAddress)
        Return eh.Send(True)


    End Function

#End Region

End Class
End Namespace
