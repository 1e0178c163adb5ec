Imports System.Runtime.CompilerServices
Imports System.Timers
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Menu
Imports GALROREN.Main.Models
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

''' <summary>
''' The program's main window (My.Forms.MainForm). It logs the user in before it shows, builds the
''' menus the user may see, opens the screen behind a menu item, and reports screen errors. Once a
''' minute it logs the user out after the configured inactivity or session length, or when the
''' security web service no longer accepts the session.
''' </summary>
Public Class MainForm
    Inherits RalnoRo.WinForms.Base.MainForm

#Region " Private Member Variables "

    Private _loginCredentials As LoginCredentials
    Private _loginDateTime As Date
    ''' <summary>
    ''' A screen that aborts while opening reports from its own Initialise and again from
    ''' OpenScreen; the user is told once.
    ''' </summary>
    Private _lastCriticalConfiguration As RalnoRo.WinForms.Base.Configuration
    Private _lastCriticalMessage As String

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        SetupScreen()
        KeyPreview = True

        AddHandler LeftMenu.MenuItemSelected, AddressOf MenuItemSelected
        AddHandler TopMenu.MenuItemSelected, AddressOf MenuItemSelected
        ' The timer raises Elapsed on the window's thread, where the screens live.
        statusBarTimer.SynchronizingObject = Me
        AddHandler statusBarTimer.Elapsed, AddressOf StatusBarTimer_Elapsed
    End Sub

#End Region

#Region " Start "

    ''' <summary>
    ''' The window stays hidden until the login succeeds; a cancelled login ends the program.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        WFSV.AppTitle = APSV.AppDisplayName
        WFSV.MainThreadId = Threading.Thread.CurrentThread.ManagedThreadId
        Text = WFSV.AppTitle
        SetAPSVDelegates()
        APSV.ReportImage = New Drawing.Bitmap(200, 60) ' the reports' logo: the program's art is missing, a blank placeholder
        WFSV.LogUserActivity = AddressOf LogUserActivity

        If Not Login() Then
            MainForm_ForceExit()
            Exit Sub
        End If

        MenuManager.CreateMenus(LeftMenu, TopMenu)
        CustomPostLoginProcess.SetCustomSettings()

        MainToolStripStatusLabel.Text = $"{WFSV.CurrentUser.DisplayName} - {_loginCredentials.Server} / {_loginCredentials.Database}{APSV.MainToolStripStatusSuffix}"
        VersionToolStripLabel.Text = $"v{My.Application.Info.Version}"

        statusBarTimer.Start()

        Visible = True
        WindowState = FormWindowState.Maximized
    End Sub

    ''' <summary>
    ''' The data layer reports its waits, errors and credential needs through APSV.
    ''' </summary>
    Private Sub SetAPSVDelegates()
        APSV.ShowDALHourGlass = AddressOf MousePointerHelper.ShowDALHourGlass
        APSV.HideDALHourGlass = AddressOf MousePointerHelper.HideDALHourGlass
        APSV.ShowProcessHourGlass = AddressOf MousePointerHelper.ShowProcessHourGlass
        APSV.HideProcessHourGlass = AddressOf MousePointerHelper.HideProcessHourGlass
        APSV.ShowEmailHourGlass = AddressOf MousePointerHelper.ShowEmailHourGlass
        APSV.HideEmailHourGlass = AddressOf MousePointerHelper.HideEmailHourGlass
        APSV.HandleError = Sub(errorMessage As String) MessageBoxHelper.ShowOK(errorMessage, True)
        APSV.HandleDALIsMaxRows = Sub(result As Common.DAL.Framework.CacheItem) MessageBoxHelper.ShowOK($"Only the first {result.MaxRows} rows are shown. Please narrow the filter.")
        ' Another database on the same server is opened with the logged in user's login.
        APSV.GetCredentials = Function(appNamespace As String, server As String, database As String) New Common.DAL.Framework.AppDBCredentials With {
                                  .APPNAMESPACE = appNamespace, .Server = server, .Database = database,
                                  .UserName = _loginCredentials.FullUsername, .Password = _loginCredentials.Password}
    End Sub

    Private Sub LogUserActivity(activity As String)
        _userActivityLog.Add($"{Now:yyyy-MM-dd HH:mm:ss} {activity}")
    End Sub

#End Region

#Region " Login "

    ''' <summary>
    ''' Shows the login dialogs until the user is logged in (True) or cancels the first one or the new password (False).
    ''' The instance login is used unless no instance is set up, then the full login.
    ''' </summary>
    Private Function Login() As Boolean
        Do
            If _loginCredentials Is Nothing Then _loginCredentials = New LoginCredentials
            Dim result As ScreenResult
            Dim verifyLoginResult As SecurityHelper.VerifyLoginResult

            If MAINFORMSV.AppInstances Is Nothing OrElse MAINFORMSV.AppInstances.Count = 0 Then
                result = OpenDialog(GetType(Login_Full.Editor.Configuration), New Login_Full.Editor.SpawnParameters With {.LoginCredentials = _loginCredentials})
                If result.Result <> DialogResult.OK Then Return False
                verifyLoginResult = CType(result.Fields, Login_Full.Editor.Fields).VerifyLoginResult
            Else
                result = OpenDialog(GetType(Login_Instance.Editor.Configuration), New Login_Instance.Editor.SpawnParameters With {.LoginCredentials = _loginCredentials})
                If result.Result <> DialogResult.OK Then Return False
                verifyLoginResult = CType(result.Fields, Login_Instance.Editor.Fields).VerifyLoginResult
            End If

            If verifyLoginResult.IsTwoFactorAccessCodeRequired Then
                result = OpenDialog(GetType(Login_TwoFactor.Editor.Configuration), New Login_TwoFactor.Editor.SpawnParameters With {.LoginCredentials = _loginCredentials, .VerifyLoginResult = verifyLoginResult})
                If result.Result <> DialogResult.OK Then Continue Do
                Dim twoFactorTypeID As Integer? = CType(result.Fields, Login_TwoFactor.Editor.Fields).TwoFactorTypeID

                result = OpenDialog(GetType(Login_TwoFactorValidate.Editor.Configuration), New Login_TwoFactorValidate.Editor.SpawnParameters With {.LoginCredentials = _loginCredentials, .VerifyLoginResult = verifyLoginResult, .TwoFactorTypeID = twoFactorTypeID})
                If result.Result <> DialogResult.OK Then Continue Do
                verifyLoginResult = CType(result.Fields, Login_TwoFactorValidate.Editor.Fields).VerifyLoginResult
            End If

            If StartSession(verifyLoginResult.DBUserID) Then
                ' A temporary password (a reset or a new user's) is changed before the session goes on.
                Do While WFSV.CurrentUser.IsTemporaryPassword
                    MessageBoxHelper.ShowOK("Your password is a temporary one. Please change it now.")
                    If Not ChangePassword() Then Return False
                Loop
                Return True
            End If
        Loop
    End Function

    ''' <summary>
    ''' Connects to the database with the user's own login, checks the program version and loads
    ''' the user and the user's permissions into WFSV.CurrentUser.
    ''' </summary>
    Private Function StartSession(dbUserID As Integer?) As Boolean
        Dim dataLayer As New AppDBService()
        ' The silos read the data layer through APSV while the connection opens.
        APSV.DataLayer = dataLayer
        If Not dataLayer.OpenConn(_loginCredentials.Server, _loginCredentials.Database, _loginCredentials.FullUsername, _loginCredentials.Password) Then
            MessageBoxHelper.ShowOK($"Could not connect to the database:{vbCrLf}{vbCrLf}{dataLayer.DBConnection.ConnectionError}", True)
            Return False
        End If

        Dim config = APSV.DataLayer.Config.Get(Nothing)
        If Not config.Success OrElse Not config.IsSingleRow Then
            MessageBoxHelper.ShowOK(If(config.Success, config.SingleRowDataErrorMessage, config.UserErrorMessage(Nothing)), True)
            Return False
        End If
        APSV.AppInstance = CType(config.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.Config.Fields.APPINSTANCEID), Enums.DBAppInstance)
        ' The screens' header and filter panels take the app instance's colour (an HTML colour).
        Dim applicationColor = config.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Config.Fields.APPLICATIONCOLOR)
        If Not String.IsNullOrEmpty(applicationColor) Then MAINFORMSV.ApplicationColor = ColorTranslator.FromHtml(applicationColor)

        If Not IsVersionValid(config.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Config.Fields.DOWNLOADURL)) Then Return False

        Dim dbUser = APSV.DataLayer.DBUser.Get(dbUserID)
        If Not dbUser.Success OrElse Not dbUser.IsSingleRow Then
            MessageBoxHelper.ShowOK(If(dbUser.Success, dbUser.SingleRowDataErrorMessage, dbUser.UserErrorMessage(Nothing)), True)
            Return False
        End If
        Dim userRow As DataRow = dbUser.Data.Rows(0)
        Dim userName As String = userRow.Field(Of String)(Common.DAL.Silos.DBUser.Fields.USERNAME)

        Dim permissions = APSV.DataLayer.DBUserPermission.Get(userName)
        If Not permissions.Success Then
            MessageBoxHelper.ShowOK(permissions.UserErrorMessage(Nothing), True)
            Return False
        End If

        WFSV.CurrentUser = New Security.DBUser With {
            .UserID = dbUserID,
            .UserName = userName,
            .DisplayName = userRow.Field(Of String)(Common.DAL.Silos.DBUser.Fields.DISPLAYNAME),
            .EmailAddress = userRow.Field(Of String)(Common.DAL.Silos.DBUser.Fields.EMAILADDRESS),
            .UserRoleID = userRow.Field(Of Integer?)(Common.DAL.Silos.DBUser.Fields.USERROLEID),
            .IsTemporaryPassword = userRow.Field(Of String)(Common.DAL.Silos.DBUser.Fields.TEMPORARYPASSWORD) IsNot Nothing,
            .SecurityContext = New SecurityContext(permissions.Data)
        }

        ' The user's options, as DBUser_Options.Editor saves them.
        WFSV.IsAutoCollapseLeftMenu = userRow.Field(Of Boolean)(Common.DAL.Silos.DBUser.Fields.ISAUTOCOLLAPSELEFTMENU)
        WFSV.IsAutoCollapseFilterPanel = userRow.Field(Of Boolean)(Common.DAL.Silos.DBUser.Fields.ISAUTOCOLLAPSEFILTERPANEL)
        FilterAutoPopulateHelper.LocationID = userRow.Field(Of Integer?)(Common.DAL.Silos.DBUser.Fields.DEFAULTLOCATIONID)
        APSV.HasChangeLog = userRow.Field(Of Boolean)(Common.DAL.Silos.DBUser.Fields.HASCHANGELOG)

        _loginDateTime = Now
        APSV.LastActivityDateTime = _loginDateTime
        WFSV.LogUserActivity($"Logged in as {userName}")

        Return True
    End Function

    ''' <summary>
    ''' This program's version against the database's current version. An out of date program is
    ''' refused and the download link shown; a newer one (pre-release) may log in.
    ''' </summary>
    Private Function IsVersionValid(downloadURL As String) As Boolean
        Dim version As Version = My.Application.Info.Version

        Select Case VersionHelper.GetVersionStatus(version.Major, version.Minor, version.Revision)
            Case VersionHelper.VersionStatus.Valid
                Return True
            Case VersionHelper.VersionStatus.PreRelease
                APSV.MainToolStripStatusSuffix = " (Pre-Release)"
                Return True
            Case VersionHelper.VersionStatus.PreviousRelease
                MessageBoxHelper.ShowOK($"This version of {APSV.AppDisplayName} ({version}) is out of date. The current version is {VersionHelper.GetDatabaseVersionAsString()}." &
                                        If(String.IsNullOrEmpty(downloadURL), "", $"{vbCrLf}{vbCrLf}Please download it from {downloadURL}"), True)
                Return False
            Case Else
                MessageBoxHelper.ShowOK($"The version of {APSV.AppDisplayName} could not be checked against the database.", True)
                Return False
        End Select
    End Function

#End Region

#Region " Menu "

    Private Sub MenuItemSelected(sender As Object, e As MenuItemSelectedEventArgs)
        Select Case e.MenuItem
            Case "ChangePassword"
                ChangePassword()
            Case "RefreshCache"
                APSV.DataLayer.ExpireAllCache()
                RefreshScreen()
            Case "RedrawNextView"
                ExpireNextView()
            Case "DBUser_Options_Editor"
                OpenUserOptions()
            Case Else
                OpenMenuScreen(e.MenuItem)
        End Select
    End Sub

    ''' <summary>
    ''' A menu item is named Folder_Kind after its screen, GALROREN.Main.Screens.Folder.Kind. The
    ''' folder may hold underscores itself, so the kind is what follows the last one. A screen opens
    ''' as its configuration's code shows it (its DialogForm or its ScreenWindow); else editors open
    ''' as dialogs, the other kinds in the screen dock.
    ''' </summary>
    Private Sub OpenMenuScreen(menuItem As String)
        Dim kindIndex As Integer = menuItem.LastIndexOf("_"c)
        Dim screenNamespace As String = $"{GetType(MainForm).Namespace}.{menuItem.Substring(0, Math.Max(kindIndex, 0))}.{menuItem.Substring(kindIndex + 1)}"
        Dim configurationType As Type = GetType(MainForm).Assembly.GetType($"{screenNamespace}.Configuration")

        If kindIndex < 0 OrElse configurationType Is Nothing Then
            MessageBoxHelper.ShowOK($"The screen '{menuItem}' is not available.", True)
            Exit Sub
        End If

        Dim spawnParametersType As Type = GetType(MainForm).Assembly.GetType($"{screenNamespace}.SpawnParameters")
        Dim spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters = If(spawnParametersType Is Nothing, Nothing, CType(Activator.CreateInstance(spawnParametersType), RalnoRo.WinForms.Interfaces.ISpawnParameters))

        If If(ShownAsDialog(configurationType), menuItem.EndsWith("_Editor")) Then
            OpenDialog(configurationType, spawnParameters)
        Else
            OpenScreen(configurationType, spawnParameters, True)
        End If
    End Sub

    ''' <summary>
    ''' User Options edits the logged-in user's own options.
    ''' </summary>
    Private Sub OpenUserOptions()
        OpenDialog(GetType(DBUser_Options.Editor.Configuration), New DBUser_Options.Editor.SpawnParameters With {.DBUserID = WFSV.CurrentUser.UserID})
    End Sub

    ''' <summary>
    ''' How the screen's own configuration code shows it: True when it works on its DialogForm only,
    ''' False on its ScreenWindow (a dock tab) only, Nothing when it names neither or both.
    ''' </summary>
    Private Shared Function ShownAsDialog(configurationType As Type) As Boolean?
        Dim called As New HashSet(Of String)
        For Each method In configurationType.GetMethods(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
            Dim il = method.GetMethodBody()?.GetILAsByteArray()
            If il Is Nothing Then Continue For
            ' call and callvirt take the called method's metadata token
            For i = 0 To il.Length - 5
                If il(i) <> &H28 AndAlso il(i) <> &H6F Then Continue For
                Try
                    called.Add(configurationType.Module.ResolveMethod(BitConverter.ToInt32(il, i + 1)).Name)
                Catch ex As Exception
                End Try
            Next
        Next
        Dim isDialog = called.Contains("get_DialogForm"), isWindow = called.Contains("get_ScreenWindow")
        If isDialog = isWindow Then Return Nothing
        Return isDialog
    End Function

    ''' <summary>
    ''' Asks for the current and a new password and has the security web service change it.
    ''' False when the user cancels (leaves a password empty).
    ''' </summary>
    Private Function ChangePassword() As Boolean
        Dim oldPassword As String = InputBox("Current Password:", "Change Password")
        If String.IsNullOrEmpty(oldPassword) Then Return False
        Dim newPassword As String = InputBox("New Password:", "Change Password")
        If String.IsNullOrEmpty(newPassword) Then Return False
        If InputBox("Confirm New Password:", "Change Password") <> newPassword Then
            MessageBoxHelper.ShowOK("The new passwords do not match.", True)
            Return True
        End If

        Dim result = SecurityHelper.ChangeUserPassword(_loginCredentials.FullUsername, oldPassword, newPassword)
        If result.IsCriticalError Then
            MessageBoxHelper.ShowOK(result.CriticalErrorMessage, True)
            Return True
        End If

        _loginCredentials.Password = newPassword
        WFSV.CurrentUser.IsTemporaryPassword = False
        MessageBoxHelper.ShowOK("Your password has been changed.")
        Return True
    End Function

    ''' <summary>
    ''' The menus show no counts of their own; they are repainted so a changed caption shows.
    ''' </summary>
    Public Sub RefreshMenuItems()
        LeftMenu.Refresh()
        TopMenu.Refresh()
    End Sub

#End Region

#Region " Auto Log Out "

    ''' <summary>
    ''' Runs once a minute. The Config values, in minutes or hours, 0 or empty meaning never:
    ''' SESSIONLOGOUTINACTIVITYMINS logs out after that long without database activity,
    ''' SESSIONLOGOUTHOURS after that long logged in, and TIMERSLEEPINACTIVITYMINS stops the
    ''' session check with the security web service while the user has been away that long.
    ''' This check's own database calls do not count as activity.
    ''' </summary>
    Private Sub StatusBarTimer_Elapsed(sender As Object, e As ElapsedEventArgs)
        If IsAutoLogOutInProgress OrElse Not WFSV.IsUserLoggedIn Then Exit Sub

        Dim lastActivity As Date = APSV.LastActivityDateTime
        Try
            Dim config = APSV.DataLayer.Config.Get(Nothing)
            If Not config.Success OrElse Not config.IsSingleRow Then Exit Sub
            Dim configRow As DataRow = config.Data.Rows(0)
            Dim logOutInactivityMins As Integer? = configRow.Field(Of Integer?)(Common.DAL.Silos.Config.Fields.SESSIONLOGOUTINACTIVITYMINS)
            Dim logOutHours As Integer? = configRow.Field(Of Integer?)(Common.DAL.Silos.Config.Fields.SESSIONLOGOUTHOURS)
            Dim sleepInactivityMins As Integer? = configRow.Field(Of Integer?)(Common.DAL.Silos.Config.Fields.TIMERSLEEPINACTIVITYMINS)
            Dim inactiveMinutes As Double = (Now - lastActivity).TotalMinutes

            If logOutInactivityMins > 0 AndAlso inactiveMinutes >= logOutInactivityMins Then
                AutoLogOut($"You have been logged out after {logOutInactivityMins} minutes of inactivity.")
                Exit Sub
            End If

            If logOutHours > 0 AndAlso (Now - _loginDateTime).TotalHours >= logOutHours Then
                AutoLogOut($"You have been logged out because your session has reached {logOutHours} hours.")
                Exit Sub
            End If

            If sleepInactivityMins > 0 AndAlso inactiveMinutes >= sleepInactivityMins Then Exit Sub

            Dim version As Version = My.Application.Info.Version
            Dim result = SecurityHelper.VerifySession(_loginCredentials.SecurityWebServiceURL, WFSV.CurrentUser.UserID.Value, version.Major, version.Minor, version.Revision, _loginDateTime)
            If result.IsCriticalError Then AutoLogOut(result.CriticalErrorMessage)
        Catch ex As Exception
            LogHandledWindowsException("MainForm.StatusBarTimer_Elapsed", "An error occurred while checking the session", Nothing, ex)
        Finally
            If Not IsAutoLogOutInProgress Then APSV.LastActivityDateTime = lastActivity
        End Try
    End Sub

    ''' <summary>
    ''' Closes every screen, even one with unsaved changes, ends the database session and the
    ''' program, and tells the user why.
    ''' </summary>
    Private Sub AutoLogOut(reason As String)
        IsAutoLogOutInProgress = True
        statusBarTimer.Stop()
        WFSV.LogUserActivity($"Auto Log Out: {reason}")

        CloseAllScreens()
        Hide()
        APSV.DataLayer.CloseConn()
        Microsoft.Data.SqlClient.SqlConnection.ClearAllPools()

        IsAutoLogOutConfirmationVisible = True
        MessageBoxHelper.ShowOK(reason, True)
        IsAutoLogOutConfirmationVisible = False

        MainForm_ForceExit()
    End Sub

#End Region

#Region " Error Reporting "

    ''' <summary>
    ''' A screen that cannot go on: the error is logged, the user told, and the screen closed.
    ''' </summary>
    Public Overrides Sub ScreenCriticalError(ByVal configuration As RalnoRo.WinForms.Base.Configuration)
        If configuration Is Nothing OrElse Not configuration.IsAbortAndClose Then Exit Sub

        Dim message As String = If(configuration.AbortErrorMessage, configuration.AbortException?.Message)
        If configuration Is _lastCriticalConfiguration AndAlso message = _lastCriticalMessage Then Exit Sub
        _lastCriticalConfiguration = configuration
        _lastCriticalMessage = message

        GeneralHelpers.LogError(configuration.ScreenName, Enums.ErrorType.ScreenCriticalError, configuration.UserAbortErrorMessage, message,
                                Nothing, configuration.AbortException, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, WFSV.CurrentUser?.UserID,
                                If(configuration.AbortDebugInfo, String.Join(vbCrLf, _userActivityLog.AsEnumerable.Reverse())))

        ErrorReporting(If(configuration.UserAbortErrorMessage, $"An error occurred on the {configuration.ScreenTitle} screen:{vbCrLf}{vbCrLf}{ErrorHelper.FormatError(message)}"))

        CloseScreen(configuration)
    End Sub

    ''' <summary>
    ''' A screen error the screen carries on from: the user is told, nothing is closed.
    ''' </summary>
    Public Sub ScreenNonCriticalError(ByVal configuration As RalnoRo.WinForms.Base.Configuration)
        ErrorReporting(If(configuration.UserAbortErrorMessage, ErrorHelper.FormatError(configuration.AbortErrorMessage)))
    End Sub

    Public Sub ErrorReporting(ByVal userErrorMessage As String)
        MousePointerHelper.HideUIHourGlass()
        MessageBoxHelper.ShowOK(userErrorMessage, True)
    End Sub

    Public Overrides Sub LogHandledWindowsException(ByVal eventName As String, ByVal userErrorMessage As String, Optional ByVal parameterText As String = Nothing, Optional ByVal ex As Exception = Nothing)
        GeneralHelpers.LogError(eventName, Enums.ErrorType.WindowsMethodException, userErrorMessage, ex?.Message, Nothing, ex, Nothing, Nothing, Nothing, parameterText, Nothing, Nothing, WFSV.CurrentUser?.UserID, Nothing)
    End Sub

    Public Sub LogScreenProcResultError(ByVal procResult As Common.DAL.Framework.ProcResult, <CallerFilePath> Optional ByVal filePath As String = Nothing, <CallerMemberName> Optional ByVal methodName As String = Nothing)
        GeneralHelpers.LogError($"{GeneralHelpers.GetScreenNameFromFilePath(filePath)} - {methodName}", Enums.ErrorType.ScreenProcResultError, procResult.UserErrorMessage(Nothing, Nothing), procResult.ExtendedErrorMessage,
                                Nothing, Nothing, Nothing, Nothing, Nothing, procResult.ParameterText, Nothing, Nothing, WFSV.CurrentUser?.UserID, Nothing)
    End Sub

    Public Sub LogCustomMethodException(ByVal ex As Exception, <CallerFilePath> Optional ByVal filePath As String = Nothing, <CallerMemberName> Optional ByVal methodName As String = Nothing)
        GeneralHelpers.LogError($"{GeneralHelpers.GetScreenNameFromFilePath(filePath)} - {methodName}", Enums.ErrorType.CustomMethodException, Nothing, ex.Message,
                                Nothing, ex, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, WFSV.CurrentUser?.UserID, Nothing)
    End Sub

    Public Sub LogScreenRuntimeError(ByVal errorMessage As String, <CallerFilePath> Optional ByVal filePath As String = Nothing, <CallerMemberName> Optional ByVal methodName As String = Nothing)
        GeneralHelpers.LogError($"{GeneralHelpers.GetScreenNameFromFilePath(filePath)} - {methodName}", Enums.ErrorType.ScreenRuntimeError, Nothing, errorMessage,
                                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, WFSV.CurrentUser?.UserID, Nothing)
    End Sub

#End Region

#Region " Keys "

    ''' <summary>
    ''' Enter in a scanning text box moves on as Tab would. On a dialog the move waits until the
    ''' dialog is idle (Application_Idle in the base).
    ''' </summary>
    Public Sub SendTabKeyPress(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim control As Control = TryCast(sender, Control)
        If control Is Nothing Then Exit Sub

        If CurrentDialog IsNot Nothing Then
            SelectNextControlFrom = control
        Else
            control.FindForm()?.SelectNextControl(control, True, True, True, True)
        End If
    End Sub

#End Region

End Class
