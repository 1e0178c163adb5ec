' Stand-in for the security web service: the answers to each call SecurityHelper (002) makes. Logins are
' checked by opening a PostgreSQL connection as the user's own login role with the password given; the
' user's row, two-factor state and passwords go through the database's own usp_Permissions_* functions.
' Access codes and temporary passwords are emailed to the user through the database's main email server
' (RemoteServer 1, as EmailHelper sends) and written to standard output too.

Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Npgsql
Imports NpgsqlTypes

Namespace Global.SecurityWebServiceStandIn

    Public Class ServiceSettings
        Public Property PgHost As String
        Public Property PgPort As Integer
        Public Property Database As String
        Public Property ServiceUser As String
        Public Property ServicePassword As String

        ''' <summary>The SQL Server stand-in lower-cases login and database names; so does this one.</summary>
        Public Function ConnectionString(userName As String, password As String) As String
            Dim csb As New NpgsqlConnectionStringBuilder With {
                .Host = PgHost,
                .Port = PgPort,
                .Database = Database.ToLowerInvariant(),
                .Username = userName.ToLowerInvariant(),
                .Password = password,
                .Pooling = False,
                .Timeout = 5
            }
            Return csb.ConnectionString
        End Function
    End Class

    ''' <summary>A refusal the caller shows to the user: HTTP 400 with {"ErrorMessage": ...}.</summary>
    Public Class ServiceError
        Inherits Exception
        Public ReadOnly Property StatusCode As Integer
        Public Sub New(message As String, Optional statusCode As Integer = 400)
            MyBase.New(message)
            Me.StatusCode = statusCode
        End Sub
    End Class

    Public Class SecurityService

        Private ReadOnly _settings As ServiceSettings

        Public Sub New(settings As ServiceSettings)
            _settings = settings
        End Sub

#Region "HTTP"

        Public Sub Answer(context As HttpListenerContext)
            Dim status As Integer = 200
            Dim reply As Object
            Dim path As String = context.Request.Url.AbsolutePath.Trim("/"c)
            Try
                If context.Request.HttpMethod <> "POST" Then Throw New ServiceError($"{context.Request.HttpMethod} is not supported", 405)
                Dim body As String
                Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
                    body = reader.ReadToEnd()
                End Using
                Dim model As JObject = If(String.IsNullOrWhiteSpace(body), New JObject(), JObject.Parse(body))
                reply = Handle(path, model, context.Request.Headers("authorization"))
            Catch ex As ServiceError
                status = ex.StatusCode
                reply = New With {.ErrorMessage = ex.Message}
            Catch ex As Exception
                status = 500
                reply = New With {.ErrorMessage = $"The security web service failed: {ex.Message}"}
            End Try
            Console.WriteLine($"{Date.Now:HH:mm:ss} POST /{path} -> {status}")
            Try
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(reply))
                context.Response.StatusCode = status
                context.Response.ContentType = "application/json; charset=utf-8"
                context.Response.ContentLength64 = bytes.Length
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                context.Response.Close()
            Catch ex As Exception
                Console.Error.WriteLine($"SecurityWebService: could not answer /{path}: {ex.Message}")
            End Try
        End Sub

        ''' <summary>Answers one call by its path (SecurityHelper's relative URIs), case-insensitively.</summary>
        Public Function Handle(path As String, model As JObject, authorization As String) As Object
            Select Case path.ToLowerInvariant()
                Case "verifylogin" : Return VerifyLogin(model)
                Case "verifysession" : Return VerifySession(model)
                Case "twofactoraccesscoderequest" : Return TwoFactorAccessCodeRequest(model)
                Case "twofactorauthenticatorrequest" : Return TwoFactorAuthenticatorRequest(model)
                Case "passwordreset" : Return PasswordReset(model)
                Case "passwordchange" : Return PasswordChange(model, authorization)
                Case Else : Throw New ServiceError($"Unknown call '{path}'", 404)
            End Select
        End Function

#End Region

#Region "Calls"

        ''' <summary>
        ''' VerifyLoginModel in, VerifyLoginResult out. The password is right when PostgreSQL accepts it for the
        ''' user's login role (AppNamespace_UserName). A user whose row has HasTwoFactor gets
        ''' IsTwoFactorAccessCodeRequired until a valid access code comes with the call, unless the device is trusted.
        ''' A login that needs no more is recorded through usp_Permissions_ProcessLogin, as the user. The user's row is
        ''' read through the service's own login: the security job takes an inactive user's login out of the database.
        ''' </summary>
        Private Function VerifyLogin(model As JObject) As Object
            Dim userName As String = Text(model, "UserName")
            Dim password As String = Text(model, "Password")
            If String.IsNullOrWhiteSpace(userName) OrElse String.IsNullOrEmpty(password) Then
                Throw New ServiceError("Please enter your username and password")
            End If

            Dim config As DataRow = ConfigRow()
            Dim loginName As String = LoginNameOf(userName, config)

            Using conn As NpgsqlConnection = OpenAs(loginName, password, "The username or password is incorrect"), service As NpgsqlConnection = OpenService()
                Dim users As DataTable = Query(service, "SELECT * FROM dbo.usp_permissions_getdbuser_byusername(compositeusername => @compositeusername)",
                                               P("compositeusername", NpgsqlDbType.Text, userName))
                If users.Rows.Count <> 1 Then Throw New ServiceError("The username or password is incorrect")
                Dim user As DataRow = users.Rows(0)
                If Not user.Field(Of Boolean)("isvalid") Then Throw New ServiceError("Your account is inactive, please contact your administrator")

                Dim dbUserID As Integer = user.Field(Of Integer)("dbuserid")
                Dim isCodeRequired As Boolean = False

                If user.Field(Of Boolean)("hastwofactor") AndAlso Not IsTrustedDevice(conn, dbUserID, Text(model, "DeviceName")) Then
                    Dim twoFactorTypeID As Integer? = Int(model, "TwoFactorTypeID")
                    Dim accessCode As String = Text(model, "TwoFactorAccessCode")
                    If twoFactorTypeID Is Nothing OrElse String.IsNullOrWhiteSpace(accessCode) Then
                        isCodeRequired = True
                    Else
                        ValidateAccessCode(conn, dbUserID, twoFactorTypeID.Value, accessCode)
                    End If
                End If

                If Not isCodeRequired Then
                    ' the login is recorded (and a device the user trusts kept), so the security job does not take the
                    ' user's database sessions for ones reached another way
                    Execute(conn, "SELECT dbo.usp_permissions_processlogin(dbuserid => @dbuserid, processid => @processid, devicename => @devicename, istrustdevice => @istrustdevice, twofactortypeid => @twofactortypeid)",
                            P("dbuserid", NpgsqlDbType.Integer, dbUserID), P("processid", NpgsqlDbType.Integer, Int(model, "ProcessID")),
                            P("devicename", NpgsqlDbType.Text, Text(model, "DeviceName")),
                            P("istrustdevice", NpgsqlDbType.Boolean, String.Equals(Text(model, "IsTrustDevice"), "true", StringComparison.OrdinalIgnoreCase)),
                            P("twofactortypeid", NpgsqlDbType.Integer, Int(model, "TwoFactorTypeID")))
                End If
                Console.WriteLine($"VerifyLogin {userName}: DBUserID {dbUserID}{If(isCodeRequired, ", access code required", "")}")
                Return New With {
                    .DBUserID = CType(dbUserID, Integer?),
                    .Success = True,
                    .DefaultTwoFactorTypeID = user.Field(Of Integer?)("defaulttwofactortypeid"),
                    .IsTwoFactorAccessCodeRequired = isCodeRequired,
                    .TwoFactorExpiryDays = config.Field(Of Integer?)("twofactorexpirydays"),
                    .IsTwoFactorAuthenticatorEmailSent = user.Field(Of Boolean)("istwofactorauthenticatoremailsent"),
                    .MaskedEmailAddress = user.Field(Of String)("maskedemailaddress")
                }
            End Using
        End Function

        ''' <summary>
        ''' VerifySessionModel in: the session stands while its user is known and active and did not begin before
        ''' the user's forced log-out (usp_Permissions_GetDBUser_ForcedLogOut); else the log-out notes are the answer.
        ''' </summary>
        Private Function VerifySession(model As JObject) As Object
            Dim dbUserID As Integer? = Int(model, "DBUserID")
            Dim logInDateTime As Date? = model.GetValue("LogInDateTime", StringComparison.OrdinalIgnoreCase)?.ToObject(Of Date?)()
            Using conn As NpgsqlConnection = OpenService()
                Dim user As DataRow = UserRow(conn, dbUserID)
                If user Is Nothing Then Throw New ServiceError("Your session is not valid: the user is not known")
                If Not user.Field(Of Boolean)("isactive") Then Throw New ServiceError("Your session is not valid: your account is inactive")
                Dim forced As DataTable = Query(conn, "SELECT * FROM dbo.usp_permissions_getdbuser_forcedlogout(dbuserid => @dbuserid)",
                                                P("dbuserid", NpgsqlDbType.Integer, dbUserID))
                If forced.Rows(0).Field(Of Date?)("forcedlogoutdatetime") > logInDateTime Then
                    Throw New ServiceError(If(forced.Rows(0).Field(Of String)("logoutnotes"), "You have been logged out by an administrator"))
                End If
            End Using
            Return New JObject()
        End Function

        ''' <summary>A new email access code for the user, emailed (and printed).</summary>
        Private Function TwoFactorAccessCodeRequest(model As JObject) As Object
            Dim dbUserID As Integer? = Int(model, "DBUserID")
            Using conn As NpgsqlConnection = OpenService()
                Execute(conn, "SELECT dbo.usp_permissions_processdbuser_twofactoraccesscoderequest(dbuserid => @dbuserid)",
                        P("dbuserid", NpgsqlDbType.Integer, dbUserID))
                Dim user As DataRow = UserRow(conn, dbUserID)
                Console.WriteLine($"Access code for {user.Field(Of String)("username")} <{user.Field(Of String)("emailaddress")}>: {user.Field(Of String)("twofactoraccesscode")}")
                Mail(conn, user, "Your access code", $"Your access code: {user.Field(Of String)("twofactoraccesscode")}")
            End Using
            Return New JObject()
        End Function

        ''' <summary>Queues the authenticator app set-up email (sent by the security refresh job).</summary>
        Private Function TwoFactorAuthenticatorRequest(model As JObject) As Object
            Dim dbUserID As Integer? = Int(model, "DBUserID")
            Using conn As NpgsqlConnection = OpenService()
                Execute(conn, "SELECT dbo.usp_permissions_processdbuser_twofactorauthenticatorrequest(dbuserid => @dbuserid)",
                        P("dbuserid", NpgsqlDbType.Integer, dbUserID))
            End Using
            Return New JObject()
        End Function

        ''' <summary>PasswordResetModel in: the user gets a temporary password, emailed (and printed).</summary>
        Private Function PasswordReset(model As JObject) As Object
            Dim userName As String = Text(model, "UserName")
            If String.IsNullOrWhiteSpace(userName) Then Throw New ServiceError("Please enter your username")
            Using conn As NpgsqlConnection = OpenService()
                Dim users As DataTable = Query(conn, "SELECT * FROM dbo.usp_permissions_getdbuser_byusername(compositeusername => @compositeusername)",
                                               P("compositeusername", NpgsqlDbType.Text, userName))
                If users.Rows.Count <> 1 Then Throw New ServiceError($"The username '{userName}' is not recognised")
                Dim dbUserID As Integer = users.Rows(0).Field(Of Integer)("dbuserid")
                Execute(conn, "SELECT dbo.usp_permissions_processdbuser_passwordresetrequest(dbuserid => @dbuserid)",
                        P("dbuserid", NpgsqlDbType.Integer, dbUserID))
                Dim user As DataRow = UserRow(conn, dbUserID)
                Console.WriteLine($"Temporary password for {user.Field(Of String)("username")} <{user.Field(Of String)("emailaddress")}>: {user.Field(Of String)("temporarypassword")}")
                Mail(conn, user, "Your temporary password", $"Username: {user.Field(Of String)("compositeusername")}{vbCrLf}Temporary password: {user.Field(Of String)("temporarypassword")}{vbCrLf}You will be asked to change it when you log in.")
            End Using
            Return New JObject()
        End Function

        ''' <summary>
        ''' PasswordChangeModel in, with the authorization header of remote server 3. The old password must open
        ''' the login; the new one is set through usp_Permissions_SaveDBUserPassword as that user.
        ''' </summary>
        Private Function PasswordChange(model As JObject, authorization As String) As Object
            Dim config As DataRow
            Using conn As NpgsqlConnection = OpenService()
                Dim servers As DataTable = Query(conn, "SELECT * FROM dbo.usp_system_getremoteserver(remoteserverid => 3, servertypeid => NULL)")
                Dim expected As String = If(servers.Rows.Count = 1, servers.Rows(0).Field(Of String)("loginpassword"), Nothing)
                If Not String.IsNullOrEmpty(expected) AndAlso authorization <> expected Then Throw New ServiceError("Access Denied", 401)
                config = ConfigRow(conn)
            End Using

            Dim loginName As String = Text(model, "LoginName")
            Dim newPassword As String = Text(model, "NewPassword")
            If String.IsNullOrWhiteSpace(loginName) Then Throw New ServiceError("Please enter your username")
            If String.IsNullOrEmpty(newPassword) Then Throw New ServiceError("Please enter a new password")
            Using conn As NpgsqlConnection = OpenAs(LoginNameOf(loginName, config), Text(model, "OldPassword"), "The current password is incorrect")
                Execute(conn, "SELECT * FROM dbo.usp_permissions_savedbuserpassword(dbuserid => NULL, userpassword => @userpassword, webuid => NULL)",
                        P("userpassword", NpgsqlDbType.Text, newPassword))
            End Using
            Console.WriteLine($"Password changed for {loginName}")
            Return New JObject()
        End Function

#End Region

#Region "Two-factor"

        Private Function IsTrustedDevice(conn As NpgsqlConnection, dbUserID As Integer, deviceName As String) As Boolean
            If String.IsNullOrWhiteSpace(deviceName) Then Return False
            Return Query(conn, "SELECT * FROM dbo.usp_permissions_gettwofactordevice(dbuserid => @dbuserid, devicename => @devicename)",
                         P("dbuserid", NpgsqlDbType.Integer, dbUserID), P("devicename", NpgsqlDbType.Text, deviceName)).Rows.Count > 0
        End Function

        ''' <summary>Type 1 (email): the code the database issued; type 2 (authenticator app): a TOTP of the user's secret.</summary>
        Private Sub ValidateAccessCode(conn As NpgsqlConnection, dbUserID As Integer, twoFactorTypeID As Integer, accessCode As String)
            Select Case twoFactorTypeID
                Case 1
                    Execute(conn, "SELECT * FROM dbo.usp_permissions_processdbuser_twofactoraccesscode(dbuserid => @dbuserid, twofactoraccesscode => @code, webuid => NULL)",
                            P("dbuserid", NpgsqlDbType.Integer, dbUserID), P("code", NpgsqlDbType.Text, accessCode))
                Case 2
                    Dim secret As String = UserRow(conn, dbUserID)?.Field(Of String)("twofactorsecretkey")
                    If String.IsNullOrEmpty(secret) Then Throw New ServiceError("Two Factor Authentication failed: the authenticator app has not been set up")
                    If Not IsValidTotp(secret, accessCode.Replace(" ", "")) Then Throw New ServiceError("The Authenticator Access Code is incorrect")
                Case Else
                    Throw New ServiceError("Two Factor Authentication could not be validated, please select a Two Factor Authentication Type")
            End Select
        End Sub

        ''' <summary>
        ''' RFC 6238 time-based code: HMAC-SHA1 over 30-second steps, six digits, the secret's UTF-8 bytes as key
        ''' (SecurityHelper sets the app up with a secret that is not Base32); one step either side is accepted.
        ''' </summary>
        Public Shared Function IsValidTotp(secret As String, code As String, Optional atUtc As Date? = Nothing) As Boolean
            Dim stepNow As Long = CLng(Math.Floor((If(atUtc, Date.UtcNow) - New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds / 30))
            For offset As Long = -1 To 1
                If TotpCode(secret, stepNow + offset) = code Then Return True
            Next
            Return False
        End Function

        Public Shared Function TotpCode(secret As String, timeStep As Long) As String
            Dim counter As Byte() = BitConverter.GetBytes(timeStep)
            If BitConverter.IsLittleEndian Then Array.Reverse(counter)
            Dim hash As Byte()
            Using hmac As New HMACSHA1(Encoding.UTF8.GetBytes(secret))
                hash = hmac.ComputeHash(counter)
            End Using
            Dim offset As Integer = hash(hash.Length - 1) And &HF
            Dim binary As Integer = ((hash(offset) And &H7F) << 24) Or (CInt(hash(offset + 1)) << 16) Or (CInt(hash(offset + 2)) << 8) Or hash(offset + 3)
            Return (binary Mod 1000000).ToString("000000")
        End Function

#End Region

#Region "Database"

        ''' <summary>The role a user name logs in as: AppNamespace_UserName (LoginCredentials.FullUsername), lower case.</summary>
        Private Shared Function LoginNameOf(userName As String, config As DataRow) As String
            Dim prefix As String = config.Field(Of String)("appnamespace") & "_"
            If userName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then Return userName.ToLowerInvariant()
            Return (prefix & userName).ToLowerInvariant()
        End Function

        Private Function ConfigRow() As DataRow
            Using conn As NpgsqlConnection = OpenService()
                Return ConfigRow(conn)
            End Using
        End Function

        Private Shared Function ConfigRow(conn As NpgsqlConnection) As DataRow
            Dim config As DataTable = Query(conn, "SELECT * FROM dbo.usp_system_getconfig()")
            If config.Rows.Count <> 1 Then Throw New ServiceError("The database has no configuration record", 500)
            Return config.Rows(0)
        End Function

        Private Shared Function UserRow(conn As NpgsqlConnection, dbUserID As Integer?) As DataRow
            If dbUserID Is Nothing Then Throw New ServiceError("No DBUserID was given")
            Dim users As DataTable = Query(conn, "SELECT * FROM dbo.usp_permissions_getdbuser(dbuserid => @dbuserid)",
                                           P("dbuserid", NpgsqlDbType.Integer, dbUserID))
            Return If(users.Rows.Count = 1, users.Rows(0), Nothing)
        End Function

        ''' <summary>Emails the user through remote server 1 (MainEmail), the server EmailHelper sends from.</summary>
        Private Shared Sub Mail(conn As NpgsqlConnection, user As DataRow, subject As String, body As String)
            Dim servers As DataTable = Query(conn, "SELECT * FROM dbo.usp_system_getremoteserver(remoteserverid => 1, servertypeid => NULL)")
            If servers.Rows.Count <> 1 Then Throw New ServiceError("The database has no email server", 500)
            Dim server As DataRow = servers.Rows(0)
            Using message As New MailMessage(New MailAddress(If(server.Field(Of String)("username"), server.Field(Of String)("adminname")), server.Field(Of String)("displayname")),
                                             New MailAddress(user.Field(Of String)("emailaddress"), user.Field(Of String)("displayname"))) With {.Subject = subject, .Body = body}
                Using client As New SmtpClient(server.Field(Of String)("servername"), If(server.Field(Of Integer?)("port"), 25))
                    client.EnableSsl = server.Field(Of Boolean?)("issecure").GetValueOrDefault
                    If Not String.IsNullOrEmpty(server.Field(Of String)("loginpassword")) Then client.Credentials = New NetworkCredential(server.Field(Of String)("username"), server.Field(Of String)("loginpassword"))
                    client.Send(message)
                End Using
            End Using
        End Sub

        Private Function OpenService() As NpgsqlConnection
            Dim conn As New NpgsqlConnection(_settings.ConnectionString(_settings.ServiceUser, _settings.ServicePassword))
            conn.Open()
            Return conn
        End Function

        ''' <summary>Opens a connection as the login role; a refused login becomes the given message.</summary>
        Private Function OpenAs(loginName As String, password As String, refusedMessage As String) As NpgsqlConnection
            Dim conn As New NpgsqlConnection(_settings.ConnectionString(loginName, If(password, "")))
            Try
                conn.Open()
            Catch ex As PostgresException When ex.SqlState = "28P01" OrElse ex.SqlState = "28000"
                conn.Dispose()
                Throw New ServiceError(refusedMessage)
            Catch ex As NpgsqlException When password = "" AndAlso ex.InnerException Is Nothing
                ' An empty password is refused by the client before the server is asked.
                conn.Dispose()
                Throw New ServiceError(refusedMessage)
            End Try
            Return conn
        End Function

        Private Shared Function P(name As String, type As NpgsqlDbType, value As Object) As NpgsqlParameter
            Return New NpgsqlParameter(name, type) With {.Value = If(value, DBNull.Value)}
        End Function

        Private Shared Function Query(conn As NpgsqlConnection, sql As String, ParamArray parameters As NpgsqlParameter()) As DataTable
            Dim table As New DataTable()
            Run(conn, sql, parameters, Sub(cmd)
                                           Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                                               table.Load(reader)
                                           End Using
                                       End Sub)
            Return table
        End Function

        Private Shared Sub Execute(conn As NpgsqlConnection, sql As String, ParamArray parameters As NpgsqlParameter())
            Run(conn, sql, parameters, Sub(cmd) cmd.ExecuteNonQuery())
        End Sub

        Private Shared Sub Run(conn As NpgsqlConnection, sql As String, parameters As NpgsqlParameter(), action As Action(Of NpgsqlCommand))
            Using cmd As New NpgsqlCommand(sql, conn)
                cmd.Parameters.AddRange(parameters)
                Try
                    action(cmd)
                Catch ex As PostgresException When ex.SqlState = "P0001"
                    ' RAISE EXCEPTION from a usp_ function: its text (validation marked by a leading '*') is for the user.
                    Throw New ServiceError(ex.MessageText.TrimStart("*"c))
                End Try
            End Using
        End Sub

        Private Shared Function Text(model As JObject, name As String) As String
            Dim token As JToken = model.GetValue(name, StringComparison.OrdinalIgnoreCase)
            If token Is Nothing OrElse token.Type = JTokenType.Null Then Return Nothing
            Return token.ToString()
        End Function

        Private Shared Function Int(model As JObject, name As String) As Integer?
            Dim value As String = Text(model, name)
            If String.IsNullOrWhiteSpace(value) Then Return Nothing
            Return Integer.Parse(value)
        End Function

#End Region

    End Class

End Namespace
