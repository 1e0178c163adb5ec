' The Security, Tools and log screens (004) driven as a user drives them: the program's window logs in
' (as StartTests does), a menu item opens its screen or dialog, the screen's own fields take values and
' its own buttons save them; the rows are then read back through the data layer. The window runs its
' own message loop on a thread of its own (under Xvfb); one window serves every test of the class.
Imports System.Threading
Imports System.Windows.Forms
Imports GALROREN.Common.Helpers
Imports GALROREN.Main
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports Xunit

''' <summary>The program's window, logged in once for the tests of SecurityScreensTests.</summary>
Public Class LoggedInWindow
  Implements IDisposable

  Public Form As GALROREN.Main.Screens.MainForm
  Private _ui As Thread

  Public Sub LogIn(db As DatabaseFixture)
    If Form IsNot Nothing Then Exit Sub
    Environment.SetEnvironmentVariable("GALROREN_DBSERVER", $"127.0.0.1,{db.Port}")
    Environment.SetEnvironmentVariable("GALROREN_SECURITYWEBSERVICEURL", db.SecurityWebServiceURL)
    Models.AppInstance.ApplyLocalSettings(MAINFORMSV.AppInstances)
    Dim loaded As New ManualResetEventSlim()
    _ui = New Thread(Sub()
                       Form = StartTests.ProgramMainForm() ' the window the screens call (My.Forms.MainForm)
                       Form.Show()
                       loaded.Set()
                       Application.Run(Form)
                     End Sub) With {.IsBackground = True}
    _ui.SetApartmentState(ApartmentState.STA)
    _ui.Start()
    Dim dialog As RalnoRo.WinForms.Layout.Screens.DialogForm = Nothing
    Ui.WaitUntil(Function()
                   dialog = App.MainForm?.CurrentDialog
                   Return dialog IsNot Nothing AndAlso dialog.IsHandleCreated
                 End Function, "the login dialog")
    Dim fields = CType(dialog.Configuration.Fields, GALROREN.Main.Screens.Login_Instance.Editor.Fields)
    Ui.WaitUntil(Function() Ui.OnUI(Of Boolean)(dialog, Function() CType(fields.MainSaveButton.ButtonControl, Control).Enabled), "the log in button")
    Ui.OnUI(dialog, Function()
                      fields.UserNameTextBox.Value = DatabaseFixture.User
                      fields.PasswordTextBox.Value = DatabaseFixture.Password
                      Return True
                    End Function)
    dialog.BeginInvoke(New Action(Sub() fields.MainSaveButton.ButtonControl.PerformClick()))
    Ui.WaitUntil(Function() loaded.IsSet AndAlso WFSV.IsUserLoggedIn, "the main window")
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    If Form Is Nothing Then Exit Sub
    WFSV.CurrentUser = Nothing
    If Form.IsHandleCreated Then Form.BeginInvoke(New Action(AddressOf Form.Close))
    _ui.Join(TimeSpan.FromSeconds(10))
  End Sub
End Class

''' <summary>Waits and calls on the window's thread.</summary>
Public Module Ui
  Public Function OnUI(Of T)(control As Control, f As Func(Of T)) As T
    Return CType(control.Invoke(f), T)
  End Function

  Public Sub WaitUntil(condition As Func(Of Boolean), what As String)
    Dim deadline = DateTime.UtcNow.AddSeconds(120)
    While Not condition()
      If DateTime.UtcNow > deadline Then Assert.Fail($"timed out waiting for {what}")
      Thread.Sleep(100)
    End While
  End Sub

  ''' <summary>Closes the message boxes open now.</summary>
  Public Sub CloseMessageBoxes(control As Control)
    OnUI(control, Function()
                    For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                      box.Close()
                    Next
                    Return True
                  End Function)
  End Sub

  ''' <summary>A control's controls, every level.</summary>
  Public Iterator Function Descendants(control As Control) As IEnumerable(Of Control)
    For Each child As Control In control.Controls
      Yield child
      For Each grandChild In Descendants(child)
        Yield grandChild
      Next
    Next
  End Function

  ''' <summary>Opens a screen as its menu, button or row does (none: one a button opened) and waits for it in the dock.</summary>
  Public Function OpenScreen(Of TFields)(form As RalnoRo.WinForms.Base.MainForm, Optional open As Action = Nothing) As TFields
    If open IsNot Nothing Then form.Invoke(open)
    Dim fields As Object = Nothing
    WaitUntil(Function() OnUI(form, Function()
                                      fields = TryCast(form.ScreenDock.ActiveWindow, RalnoRo.WinForms.Layout.Screens.ScreenWindow)?.Configuration.Fields
                                      Return TypeOf fields Is TFields
                                    End Function), GetType(TFields).FullName)
    Return CType(fields, TFields)
  End Function

  ''' <summary>Opens a dialog as its menu or list does (modal, so not waited on) and waits until it shows.</summary>
  Public Function OpenDialog(Of TFields)(form As Control, open As Action) As RalnoRo.WinForms.Layout.Screens.DialogForm
    form.BeginInvoke(open)
    Dim dialog As RalnoRo.WinForms.Layout.Screens.DialogForm = Nothing
    WaitUntil(Function()
                dialog = App.MainForm.CurrentDialog
                Return dialog IsNot Nothing AndAlso TypeOf dialog.Configuration.Fields Is TFields AndAlso dialog.IsHandleCreated AndAlso OnUI(Of Boolean)(dialog, Function() dialog.Visible)
              End Function, GetType(TFields).FullName)
    Return dialog
  End Function
End Module

<Collection("database")>
Public Class SecurityScreensTests
  Implements IClassFixture(Of LoggedInWindow)

  Private ReadOnly _db As DatabaseFixture
  Private ReadOnly _form As GALROREN.Main.Screens.MainForm

  Public Sub New(db As DatabaseFixture, window As LoggedInWindow)
    _db = db
    window.LogIn(db)
    _form = window.Form
  End Sub

  <Fact>
  Public Sub UsersEditorRefusesAUserWithoutARoleThenAddsOneWithItsLogin()
    Dim name = "user" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim fields = OpenDialog(Of GALROREN.Main.Screens.DBUser.Editor.Fields)(Sub() App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.DBUser.Editor.Configuration), New GALROREN.Main.Screens.DBUser.Editor.SpawnParameters))
    Dim roleID = APSV.DataLayer.DBUserRole.Get().Data.AsEnumerable().First(Function(r) r.Field(Of String)("USERROLENAME") = "Operative").Field(Of Integer)("USERROLEID")
    Dim dialog = App.MainForm.CurrentDialog
    OnUI(dialog, Function()
                   fields.UserNameTextBox.Value = name
                   fields.DisplayNameTextBox.Value = "Test " & name
                   fields.UserInitialsTextBox.Value = "TU"
                   fields.EmailAddressTextBox.Value = name & "@localhost"
                   Return True
                 End Function)
    ' No role: the screen holds Save back, so the button gives its own message and nothing is saved.
    Press(dialog, fields.MainSaveButton)
    Assert.DoesNotContain(name, UserNames())

    OnUI(dialog, Function()
                   fields.UserRoleIDComboBox.SelectedValue = roleID
                   Return True
                 End Function)
    Press(dialog, fields.MainSaveButton)
    WaitUntil(Function() UserNames().Contains(name), "the new user")
    Dim user = APSV.DataLayer.DBUser_ByUserName.Get($"GALROREN_{name}")
    Assert.True(user.Success AndAlso user.IsSingleRow, user.ExtendedErrorMessage)

    ' Made inactive in the editor: the security job that keeps the login's role memberships in step with Active is queued.
    Dim queued = Function() CInt(RunSql(_db, "SELECT count(*) FROM dbo.DBScheduleJobQueue q JOIN dbo.DBScheduleJob j ON j.JobID = q.JobID WHERE j.JobDefID = 596"))
    Dim before = queued()
    Dim id = user.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.DBUser_ByUserName.Fields.DBUSERID)
    fields = OpenDialog(Of GALROREN.Main.Screens.DBUser.Editor.Fields)(Sub() App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.DBUser.Editor.Configuration), New GALROREN.Main.Screens.DBUser.Editor.SpawnParameters With {.DBUserID = id}))
    dialog = App.MainForm.CurrentDialog
    OnUI(dialog, Function()
                   fields.IsActiveCheckBox.IsChecked = False
                   Return True
                 End Function)
    Press(dialog, fields.MainSaveButton)
    WaitUntil(Function() queued() > before, "the security job")
    ' Before that job has run, the user's log-in is refused as inactive (SchedulerTests: after it).
    Dim password = APSV.DataLayer.DBUser.Get(id).Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DBUser.Fields.TEMPORARYPASSWORD)
    Assert.Equal("Your account is inactive, please contact your administrator", SecurityHelper.VerifyLogin(name, password, "test-device", _db.SecurityWebServiceURL).ErrorMessage)
  End Sub

  ''' <summary>The User editor of an Admin user shows the user's own role, so its required role is filled.</summary>
  <Fact>
  Public Sub UsersEditorOfAnAdminUserShowsItsOwnRole()
    Dim user = APSV.DataLayer.DBUser_ByUserName.Get($"GALROREN_{DatabaseFixture.User}").Data.Rows(0)
    Dim roleID = user.Field(Of Integer)(GALROREN.Common.DAL.Silos.DBUser_ByUserName.Fields.USERROLEID)
    Assert.True(APSV.DataLayer.DBUserRole.Get(False, roleID).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DBUserRole.Fields.ISADMIN))
    Dim fields = OpenDialog(Of GALROREN.Main.Screens.DBUser.Editor.Fields)(Sub() App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.DBUser.Editor.Configuration), New GALROREN.Main.Screens.DBUser.Editor.SpawnParameters With {
                                                                          .DBUserID = user.Field(Of Integer)(GALROREN.Common.DAL.Silos.DBUser_ByUserName.Fields.DBUSERID)}))
    Dim dialog = App.MainForm.CurrentDialog
    Assert.Equal(roleID, OnUI(dialog, Function() fields.UserRoleIDComboBox.SelectedValue))
    Press(dialog, fields.MainCancelButton)
  End Sub

  ''' <summary>User Roles: "Windows Access?" takes no edit; "Users &gt;&gt;" on a role's row opens Users listing that role's users.</summary>
  <Fact>
  Public Sub UserRolesWindowsAccessTakesNoTickAndTheUsersButtonOpensTheUsersOfThatRole()
    Dim roleID = APSV.DataLayer.DBUserRole.Get().Data.AsEnumerable().First(Function(r) r.Field(Of String)("USERROLENAME") = "Operative").Field(Of Integer)("USERROLEID")
    Dim name = "role" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Assert.True(APSV.DataLayer.DBUser.Save(Nothing, "Role User", name & "@localhost", True, Nothing, "RU", name, roleID, False, Nothing, Nothing, False, False, Nothing, False, False).Success)
    Dim roles = OpenScreen(Of GALROREN.Main.Screens.DBUserRole.List.Fields)("DBUserRole_List").Grid
    WaitUntil(Function() OnUI(Of Boolean)(_form, Function() roles.Data IsNot Nothing), "the user roles")
    ' Windows Access? is shown but not editable (its column's permission is ReadOnly): its cell takes no edit.
    Assert.False(OnUI(_form, Function()
                               Dim view = Descendants(roles).OfType(Of DataGridView)().First()
                               view.CurrentCell = view.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(GALROREN.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME).Value) = "Operative").Cells(GALROREN.Common.DAL.Silos.DBUserRole.Fields.ISWINDOWSUSER)
                               view.BeginEdit(False)
                               Return view.IsCurrentCellInEditMode
                             End Function))
    Dim users = Ui.OpenScreen(Of GALROREN.Main.Screens.DBUser.List.Fields)(_form, Sub()
                                                                                   Dim view = Descendants(roles).OfType(Of DataGridView)().First()
                                                                                   Dim row = view.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(GALROREN.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME).Value) = "Operative")
                                                                                   GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New DataGridViewCellEventArgs(view.Columns("GRID_VIEWDBUSERBUTTON").Index, row.Index)})
                                                                                 End Sub)
    WaitUntil(Function() OnUI(Of Boolean)(_form, Function() users.Grid.Data IsNot Nothing AndAlso users.Grid.Data.Rows.Count > 0), "the role's users")
    Assert.Equal(roleID, OnUI(_form, Function() users.UserRoleIDFilterComboBox.SelectedValue))
    Assert.Contains(name, OnUI(_form, Function() users.Grid.Data.AsEnumerable().Select(Function(r) r.Field(Of String)(GALROREN.Common.DAL.Silos.DBUser_List.Fields.USERNAME)).ToList()))
    Assert.All(OnUI(_form, Function() users.Grid.Data.AsEnumerable().Select(Function(r) r.Field(Of Integer)(GALROREN.Common.DAL.Silos.DBUser_List.Fields.USERROLEID)).ToList()), Sub(id) Assert.Equal(roleID, id))
    ' Clear with the focus in the role box empties it.
    OnUI(_form, Function() Descendants(users.UserRoleIDFilterComboBox).OfType(Of ComboBox)().First().Focus())
    Press(_form, users.FilterPanelClearButton)
    Assert.Equal((Nothing, ""), OnUI(_form, Function() (users.UserRoleIDFilterComboBox.SelectedValue, Descendants(users.UserRoleIDFilterComboBox).OfType(Of ComboBox)().First().Text)))
  End Sub

  <Fact>
  Public Sub RemoteServerEditorSavesAnEditedServerThatTheListShows()
    Dim display = "Mail " & Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim fields = OpenDialog(Of GALROREN.Main.Screens.RemoteServer.Editor.Fields)(Sub() App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.RemoteServer.Editor.Configuration), New GALROREN.Main.Screens.RemoteServer.Editor.SpawnParameters With {.RemoteServerID = 1}))
    Dim dialog = App.MainForm.CurrentDialog
    Assert.Equal("MainEmail", OnUI(dialog, Function() CStr(fields.AdminNameTextBox.Value)))
    OnUI(dialog, Function()
                   fields.DisplayNameTextBox.Value = display
                   Return True
                 End Function)
    Press(dialog, fields.MainSaveButton)
    WaitUntil(Function() App.MainForm.CurrentDialog Is Nothing, "the editor to close")

    Dim grid = OpenScreen(Of GALROREN.Main.Screens.RemoteServer.List.Fields)("RemoteServer_List").Grid
    Assert.Contains(display, OnUI(_form, Function() grid.Data.AsEnumerable().Select(Function(r) r.Field(Of String)(GALROREN.Common.DAL.Silos.RemoteServer.Fields.DISPLAYNAME)).ToList()))
  End Sub

  <Fact>
  Public Sub ReturnReasonsListSavesAReasonTypedIntoItsGrid()
    Dim screen = OpenScreen(Of GALROREN.Main.Screens.ReturnReason.List.Fields)("ReturnReason_List")
    ' The list shows its rows once the filter is applied.
    Press(_form, screen.FilterPanelFilterButton)
    Dim grid = screen.Grid
    WaitUntil(Function() OnUI(Of Boolean)(_form, Function() grid.Data IsNot Nothing AndAlso grid.Visible), "the return reasons")
    Dim typed = "Reason " & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim isUnknownEdited = OnUI(_form, Function()
                  Dim view = Descendants(grid).OfType(Of DataGridView)().First()
                  view.Focus()
                  ' The seeded Unknown's name takes no edit: its rule column (IsNotUnknown) is false.
                  view.CurrentCell = view.Rows.Cast(Of DataGridViewRow)().First(Function(r) Equals(r.Cells(GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONNAME).Value, "Unknown")).Cells(GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONNAME)
                  view.BeginEdit(True)
                  Dim isEdited = view.IsCurrentCellInEditMode
                  view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells(GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONNAME)
                  view.BeginEdit(True)
                  view.EditingControl.Text = typed
                  view.NotifyCurrentCellDirty(True)
                  view.EditingControl.PreProcessMessage(Message.Create(view.EditingControl.Handle, &H100, New IntPtr(Keys.Tab), IntPtr.Zero))
                  Return isEdited
                End Function)
    Press(_form, screen.GridSaveButton)
    WaitUntil(Function() APSV.DataLayer.ReturnReason.Get().Data.AsEnumerable().Any(Function(r) r.Field(Of String)(GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONNAME) = typed), "the saved reason")
    Assert.False(isUnknownEdited)
    ' The seeded Unknown is active, so a new packet (Asset Pre Check In's Add Packet) is offered it.
    Assert.Contains("Unknown", APSV.DataLayer.ReturnReason.Get(True).Data.AsEnumerable().Select(Function(r) r.Field(Of String)(GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONNAME)))
  End Sub

  ''' <summary>Manufacturer Models: Cancel with a half-entered new row (an asset type chosen, the model next) drops the row
  ''' and unlocks the screen at once.</summary>
  <Fact>
  Public Sub ManufacturerModelsCancelOfAHalfEnteredRowUnlocksTheScreen()
    Dim maker = CInt(RunSql(_db, "SELECT dbo.usp_SaveManufacturer(NULL, @p0)", "Maker " & Guid.NewGuid().ToString("N").Substring(0, 6)))
    RunSql(_db, "SELECT dbo.usp_SaveManufacturerModel((SELECT min(AssetModelID) FROM dbo.AssetModel), @p0)", maker)
    Dim screen = OpenScreen(Of GALROREN.Main.Screens.ManufacturerModel.List.Fields)("ManufacturerModel_List")
    OnUI(_form, Function()
                  screen.ManufacturerIDFilterComboBox.SelectedValue = maker
                  Return True
                End Function)
    Press(_form, screen.FilterPanelFilterButton)
    WaitUntil(Function() OnUI(Of Boolean)(_form, Function() screen.Grid.Data IsNot Nothing AndAlso screen.Grid.Data.Rows.Count = 1), "the maker's model")
    OnUI(_form, Function()
                  Dim view = Descendants(screen.Grid).OfType(Of DataGridView)().First()
                  view.Focus()
                  view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells(GALROREN.Common.DAL.Silos.ManufacturerModel.Fields.ASSETTYPEID)
                  CType(view.EditingControl, ComboBox).SelectedIndex = 0
                  view.NotifyCurrentCellDirty(True)
                  view.CommitEdit(DataGridViewDataErrorContexts.Commit)
                  view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells(GALROREN.Common.DAL.Silos.ManufacturerModel.Fields.ASSETMODELID)
                  view.BeginEdit(True)
                  Return True
                End Function)
    Assert.True(OnUI(Of Boolean)(_form, Function() App.MainForm.IsModal))
    ' The click moves the focus to Cancel first: the grid's Leave drops the blank row started.
    OnUI(_form, Function() CType(screen.GridCancelButton.ButtonControl, Control).Focus())
    Press(_form, screen.GridCancelButton)
    Assert.Same(screen, OnUI(_form, Function() CType(_form.ScreenDock.ActiveWindow, RalnoRo.WinForms.Layout.Screens.ScreenWindow)?.Configuration.Fields))
    Assert.False(OnUI(Of Boolean)(_form, Function() App.MainForm.IsModal))
    Assert.Equal(1, OnUI(_form, Function() screen.Grid.Data.Rows.Count))
  End Sub

  <Fact>
  Public Sub RolePermissionsSortByAHeaderClickAndTheEditorSavesThePermissionTypeTheListShows()
    Dim grid = OpenScreen(Of GALROREN.Main.Screens.DBUserRoleSecurity.List.Fields)("DBUserRoleSecurity_List").Grid
    WaitUntil(Function() OnUI(Of Boolean)(_form, Function() grid.Data IsNot Nothing), "the role permissions")
    ' A click on the Security Group header sorts the list by it.
    Dim firstShown = OnUI(_form, Function()
                                   Dim view = Descendants(grid).OfType(Of DataGridView)().First()
                                   Dim column = view.Columns("SECURITYGROUPNAME")
                                   GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New DataGridViewCellMouseEventArgs(column.Index, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))})
                                   Return CStr(view.Rows(0).Cells(column.Index).Value)
                                 End Function)
    Assert.Equal(grid.Data.AsEnumerable().Select(Function(r) r.Field(Of String)("SECURITYGROUPNAME")).OrderBy(Function(n) n, StringComparer.CurrentCultureIgnoreCase).First(), firstShown)
    Dim row = OnUI(_form, Function() grid.Data.AsEnumerable().First(Function(r) r.Field(Of String)("USERROLENAME") = "System"))
    Dim id = row.Field(Of Integer)("USERROLESECURITYID")
    Dim newType = If(row.Field(Of Integer)("PERMISSIONTYPEID") = 2, 3, 2)
    Dim fields = OpenDialog(Of GALROREN.Main.Screens.DBUserRoleSecurity.Editor.Fields)(Sub() App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.DBUserRoleSecurity.Editor.Configuration), New GALROREN.Main.Screens.DBUserRoleSecurity.Editor.SpawnParameters With {.UserRoleSecurityID = id}))
    Dim dialog = App.MainForm.CurrentDialog
    Assert.Equal("System", OnUI(dialog, Function() CStr(fields.UserRoleNameTextBox.Value)))
    OnUI(dialog, Function()
                   fields.PermissionTypeIDComboBox.SelectedValue = newType
                   Return True
                 End Function)
    Try
      Press(dialog, fields.MainSaveButton)
      WaitUntil(Function() APSV.DataLayer.DBUserRoleSecurity.Get(id).Data.Rows(0).Field(Of Integer)("PERMISSIONTYPEID") = newType, "the saved permission")
    Finally
      ' The role's permission goes back, for the tests that follow.
      APSV.DataLayer.DBUserRoleSecurity.Save(row.Field(Of Integer)("PERMISSIONTYPEID"), id)
    End Try
  End Sub

  <Fact>
  Public Sub ErrorLogShowsAnErrorTheProgramLoggedAndOpensItThenTheEventLogOpens()
    Dim eventName = "SecurityScreensTests " & Guid.NewGuid().ToString("N").Substring(0, 8)
    GeneralHelpers.LogError(eventName, 4, "logged by the test")
    Dim grid = OpenScreen(Of GALROREN.Main.Screens.ErrorLog.List.Fields)("ErrorLog_List").Grid
    ' Today's errors show at once.
    WaitUntil(Function() OnUI(Of Boolean)(_form, Function() grid.Data IsNot Nothing AndAlso grid.Data.AsEnumerable().Any(Function(r) r.Field(Of String)(GALROREN.Common.DAL.Silos.ErrorLog.Fields.EVENTNAME) = eventName)), "the logged error")
    Dim id = OnUI(_form, Function() grid.Data.AsEnumerable().First(Function(r) r.Field(Of String)(GALROREN.Common.DAL.Silos.ErrorLog.Fields.EVENTNAME) = eventName).Field(Of Integer)(GALROREN.Common.DAL.Silos.ErrorLog.Fields.ERRORLOGID))
    Dim fields = OpenDialog(Of GALROREN.Main.Screens.ErrorLog.Editor.Fields)(Sub() App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ErrorLog.Editor.Configuration), New GALROREN.Main.Screens.ErrorLog.Editor.SpawnParameters With {.ErrorLogID = id}))
    Dim dialog = App.MainForm.CurrentDialog
    Assert.Contains("logged by the test", OnUI(dialog, Function() CStr(fields.ErrorTextTextBox.Value)))
    Press(dialog, fields.MainCancelButton)
    ' A scheduled run names its schedule and scheduler.
    Dim run = CInt(RunSql(_db, "SELECT dbo.usp_System_SaveEventLog(EventName => @p0, ScheduleID => 772, SchedulerID => 1)", eventName))
    Dim events = OpenScreen(Of GALROREN.Main.Screens.EventLog.List.Fields)("EventLog_List").Grid
    WaitUntil(Function() OnUI(Of Boolean)(_form, Function() events.Data IsNot Nothing), "the event log")
    Dim row = OnUI(_form, Function() events.Data.AsEnumerable().First(Function(r) r.Field(Of Integer)(GALROREN.Common.DAL.Silos.EventLog.Fields.EVENTLOGID) = run))
    Assert.Equal(("Every 5 minutes", "Scheduler"), (row.Field(Of String)(GALROREN.Common.DAL.Silos.EventLog.Fields.SCHEDULENAME), row.Field(Of String)(GALROREN.Common.DAL.Silos.EventLog.Fields.SCHEDULERNAME)))
  End Sub

  <Fact>
  Public Sub ErrorLogUserNameFilterFindsTheUsersShortNameInAnyCase()
    Dim eventName = "SecurityScreensTests " & Guid.NewGuid().ToString("N").Substring(0, 8)
    GeneralHelpers.LogError(eventName, 4, "logged by the test")
    ' As the Error Log's Filter asks: a new search text goes to the database; the row's login is galroren_dal, its user name dal.
    Dim rows = APSV.DataLayer.ErrorLog.Get(APSV.SysDate(), APSV.SysDate(), eventName, UserName:=DatabaseFixture.User.ToUpper()).Data
    Assert.Equal(eventName, rows.AsEnumerable().Single().Field(Of String)(GALROREN.Common.DAL.Silos.ErrorLog.Fields.EVENTNAME))
  End Sub

  <Fact>
  Public Sub ClientReportTextSavesTheReportAddressAndAboutNamesTheDatabase()
    Dim text = "Unit 1, Test Street " & Guid.NewGuid().ToString("N").Substring(0, 6)
    Dim screen = OpenScreen(Of GALROREN.Main.Screens.Config_ReportText.Details.Fields)("Config_ReportText_Details")
    OnUI(_form, Function()
                  screen.ReportAddressTextTextBox.Value = text
                  Return True
                End Function)
    Press(_form, screen.MainSaveButton)
    WaitUntil(Function() APSV.DataLayer.Config.Get(Nothing).Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.REPORTADDRESSTEXT) = text, "the saved address text")

    Dim about = OpenDialog(Of GALROREN.Main.Screens.About.Editor.Fields)(Sub() OpenMenuItem("About_Editor"))
    Assert.EndsWith(DatabaseFixture.Database, OnUI(App.MainForm.CurrentDialog, Function() CStr(about.DatabaseTextBox.Value)))
    Press(App.MainForm.CurrentDialog, about.MainCancelButton)
  End Sub

  <Fact>
  Public Sub TwoFactorUsersLogInWithTheRightCodeOnlyAndResetAndChangedPasswordsLogIn()
    Dim name = "tf" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim url = _db.SecurityWebServiceURL
    Dim roleID = APSV.DataLayer.DBUserRole.Get().Data.AsEnumerable().First(Function(r) r.Field(Of String)("USERROLENAME") = "Operative").Field(Of Integer)("USERROLEID")
    Dim saved = APSV.DataLayer.DBUser.Save(Nothing, "Two Factor", name & "@localhost", True, Nothing, "TF", name, roleID, True, Nothing, Nothing, False, False, Nothing, False, False)
    Assert.True(saved.Success, saved.ExtendedErrorMessage)
    Dim id As Integer = saved.ReturnValue
    Dim userValue = Function(field As String) As String
                      APSV.DataLayer.ExpireAllCache()
                      Return APSV.DataLayer.DBUser.Get(id).Data.Rows(0).Field(Of String)(field)
                    End Function
    Dim password = userValue(GALROREN.Common.DAL.Silos.DBUser.Fields.TEMPORARYPASSWORD)

    Dim first = SecurityHelper.VerifyLogin(name, password, "test-device", url)
    Assert.True(first.Success AndAlso first.IsTwoFactorAccessCodeRequired, first.ErrorMessage)

    ' Emailed access code (type 1): the code arrives in the SMTP sink that remote server 1 points at; a
    ' wrong code is refused, the mailed one logs in. Reset Password mails the temporary password too.
    Using sink As New HostsFixture()
      Using conn As New Microsoft.Data.SqlClient.SqlConnection($"Data Source=127.0.0.1,{_db.Port};Initial Catalog={DatabaseFixture.Database};User ID={DatabaseFixture.UserName};Password={DatabaseFixture.Password};Encrypt=False"),
            cmd As New Microsoft.Data.SqlClient.SqlCommand($"UPDATE dbo.RemoteServer SET ServerName = '127.0.0.1', Port = {sink.SmtpPort} WHERE RemoteServerID = 1", conn)
        conn.Open()
        cmd.ExecuteNonQuery()
      End Using
      Dim mailed = Function(pattern As String) Text.RegularExpressions.Regex.Match(sink.Messages().Last(Function(m) m.Contains(name & "@localhost")), pattern).Groups(1).Value
      Assert.False(SecurityHelper.TwoFactorAccessCodeRequest(id, url).IsCriticalError)
      Dim code = mailed("access code: (\d{6})")
      Assert.False(SecurityHelper.VerifyLogin(name, password, "test-device", url, 1, If(code = "123456", "654321", "123456")).Success)
      Dim byEmail = SecurityHelper.VerifyLogin(name, password, "test-device", url, 1, code)
      Assert.True(byEmail.Success AndAlso Not byEmail.IsTwoFactorAccessCodeRequired, byEmail.ErrorMessage)

      ' Authenticator app (type 2): the code of the set-up secret now logs in, one of another time does not.
      Assert.False(SecurityHelper.TwoFactorAuthenticatorRequest(id, url).IsCriticalError)
      Dim secret = userValue(GALROREN.Common.DAL.Silos.DBUser.Fields.TWOFACTORSECRETKEY)
      Dim timeStep = CLng(Math.Floor((Date.UtcNow - New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds / 30))
      Assert.False(SecurityHelper.VerifyLogin(name, password, "test-device", url, 2, Totp(secret, timeStep - 100)).Success)
      Assert.True(SecurityHelper.VerifyLogin(name, password, "test-device", url, 2, Totp(secret, timeStep)).Success)

      ' Reset Password: a new temporary password logs in, the old one no longer does.
      Assert.False(SecurityHelper.PasswordReset(name, url).IsCriticalError)
      Dim reset = mailed("Temporary password: (\S+)")
      Assert.NotEqual(password, reset)
      Assert.True(SecurityHelper.VerifyLogin(name, reset, "test-device", url).Success)
      Assert.False(SecurityHelper.VerifyLogin(name, password, "test-device", url).Success)

      ' Tools > Change Password: the temporary password is replaced by the user's own.
      Assert.False(SecurityHelper.ChangeUserPassword($"GALROREN_{name}", reset, "Own#Pass-2024").IsCriticalError)
      Assert.True(SecurityHelper.VerifyLogin(name, "Own#Pass-2024", "test-device", url).Success)
    End Using
  End Sub

  ''' <summary>
  ''' The two-factor login of a user whose authenticator app is not set up: choosing the app there asks the security
  ''' web service for the set-up, so the user's set-up mail (with a new secret) waits for the security job.
  ''' </summary>
  <Fact>
  Public Sub TwoFactorLoginAsksForTheAuthenticatorSetUp()
    Dim name = "app" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim saved = APSV.DataLayer.DBUser.Save(Nothing, "App User", name & "@localhost", True, Nothing, "AU", name, 3, True, Nothing, Nothing, False, False, Nothing, False, False)
    Assert.True(saved.Success, saved.ExtendedErrorMessage)
    Dim id As Integer = saved.ReturnValue
    Dim login = SecurityHelper.VerifyLogin(name, APSV.DataLayer.DBUser.Get(id).Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DBUser.Fields.TEMPORARYPASSWORD), "test-device", _db.SecurityWebServiceURL)
    Assert.True(login.IsTwoFactorAccessCodeRequired AndAlso Not login.IsTwoFactorAuthenticatorEmailSent, login.ErrorMessage)
    Dim fields = OpenDialog(Of GALROREN.Main.Screens.Login_TwoFactor.Editor.Fields)(Sub() App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.Login_TwoFactor.Editor.Configuration), New GALROREN.Main.Screens.Login_TwoFactor.Editor.SpawnParameters With {
                                                                                     .LoginCredentials = New Models.LoginCredentials With {.SecurityWebServiceURL = _db.SecurityWebServiceURL}, .VerifyLoginResult = login}))
    Dim dialog = App.MainForm.CurrentDialog
    OnUI(dialog, Function()
                   fields.TwoFactorTypeIDComboBox.SelectedValue = 2
                   Return True
                 End Function)
    Press(dialog, fields.MainSaveButton)
    WaitUntil(Function()
                APSV.DataLayer.ExpireAllCache()
                Return APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.Get().Data.AsEnumerable().Any(Function(r) r.Field(Of Integer)("DBUSERID") = id)
              End Function, "the set-up mail waiting")
    Assert.NotNull(APSV.DataLayer.DBUser.Get(id).Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DBUser.Fields.TWOFACTORSECRETKEY))
  End Sub

  ''' <summary>User Roles sorted by a header click: a row typed in starts with Windows Access? (its column's default), and a
  ''' click at once on another row's Web Access? ticks that row, though the sort held for the typing is applied as it is
  ''' clicked; Save stores both.</summary>
  <Fact>
  Public Sub UserRolesNewRowStartsWithWindowsAccessAndAWebTickOnASortedListLandsOnTheRowClicked()
    Dim screen = OpenScreen(Of GALROREN.Main.Screens.DBUserRole.List.Fields)("DBUserRole_List")
    WaitUntil(Function() OnUI(Of Boolean)(_form, Function() screen.Grid.Data IsNot Nothing), "the user roles")
    Dim roleID = APSV.DataLayer.DBUserRole.Get().Data.AsEnumerable().First(Function(r) r.Field(Of String)("USERROLENAME") = "Operative").Field(Of Integer)("USERROLEID")
    Dim name = "zz" & Guid.NewGuid().ToString("N").Substring(0, 8)
    OnUI(_form, Function()
                  Dim view = Descendants(screen.Grid).OfType(Of DataGridView)().First()
                  Dim header = GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                  For i = 1 To 2 ' descending: the new row sorts first
                    header.Invoke(view, {New DataGridViewCellMouseEventArgs(view.Columns(GALROREN.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME).Index, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))})
                  Next
                  view.Focus()
                  view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells(GALROREN.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME)
                  view.BeginEdit(True)
                  view.EditingControl.Text = name
                  Dim row = view.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(GALROREN.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME).Value) = "Operative")
                  Dim cell = view.GetCellDisplayRectangle(view.Columns(GALROREN.Common.DAL.Silos.DBUserRole.Fields.ISWEBUSER).Index, row.Index, False)
                  Dim at = New IntPtr((cell.Y + cell.Height \ 2) << 16 Or (cell.X + cell.Width \ 2))
                  For Each button In {&H201, &H202} ' the left button pressed and released there
                    GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {Message.Create(view.Handle, button, New IntPtr(1), at)})
                  Next
                  Return True
                End Function)
    Try
      Press(_form, screen.GridSaveButton)
      Dim roles As IEnumerable(Of DataRow) = Nothing
      WaitUntil(Function()
                  roles = APSV.DataLayer.DBUserRole.Get().Data.AsEnumerable()
                  Return roles.Any(Function(r) r.Field(Of String)("USERROLENAME") = name)
                End Function, "the saved role")
      Assert.True(roles.First(Function(r) r.Field(Of String)("USERROLENAME") = name).Field(Of Boolean)(GALROREN.Common.DAL.Silos.DBUserRole.Fields.ISWINDOWSUSER))
      Assert.True(roles.First(Function(r) r.Field(Of Integer)("USERROLEID") = roleID).Field(Of Boolean)(GALROREN.Common.DAL.Silos.DBUserRole.Fields.ISWEBUSER))
    Finally
      ' Operative has no web access again, for the tests that follow.
      APSV.DataLayer.DBUserRole.Save(roleID, "Operative", False, False, False, Nothing)
    End Try
  End Sub

  ''' <summary>User Roles: a complete new role typed in stays when the focus leaves the grid while another role's name is blanked.</summary>
  <Fact>
  Public Sub UserRolesKeepAValidNewRowOnLeavingTheGridWhileAnotherRowIsInvalid()
    Dim screen = OpenScreen(Of GALROREN.Main.Screens.DBUserRole.List.Fields)("DBUserRole_List")
    WaitUntil(Function() OnUI(Of Boolean)(_form, Function() screen.Grid.Data IsNot Nothing), "the user roles")
    Dim name = "kept" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim column = GALROREN.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME
    Try
      OnUI(_form, Function()
                    Dim view = Descendants(screen.Grid).OfType(Of DataGridView)().First()
                    view.Focus()
                    Dim type = Sub(row As DataGridViewRow, text As String)
                                 view.CurrentCell = row.Cells(column)
                                 view.BeginEdit(True)
                                 view.EditingControl.Text = text
                                 view.NotifyCurrentCellDirty(True)
                               End Sub
                    ' Operative's name blanked, then a new role's name typed in the blank row.
                    type(view.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(column).Value) = "Operative"), "")
                    type(view.Rows(view.Rows.Count - 1), name)
                    ' The focus moves on to Cancel: the grid's Leave runs.
                    Return CType(screen.GridCancelButton.ButtonControl, Control).Focus()
                  End Function)
      Assert.Contains(name, OnUI(_form, Function() screen.Grid.Data.AsEnumerable().Select(Function(r) r.Field(Of String)(column)).ToList()))
    Finally
      Press(_form, screen.GridCancelButton)
    End Try
  End Sub

  ''' <summary>Stock Locations: a new place typed into the grid takes the Exclude From Storage Invoicing? tick, and Save stores it.</summary>
  <Fact>
  Public Sub StockLocationsNewPlaceTakesTheExcludeFromStorageInvoicingTickThatSaveStores()
    Dim screen = OpenScreen(Of GALROREN.Main.Screens.StockLocation_StockLocation.List.Fields)("StockLocation_StockLocation_List")
    OnUI(_form, Function()
                  screen.LocationIDFilterComboBox.SelectedValue = 1
                  Return True
                End Function)
    Press(_form, screen.FilterPanelFilterButton)
    WaitUntil(Function() OnUI(Of Boolean)(_form, Function() screen.Grid.Data IsNot Nothing AndAlso screen.Grid.Visible), "the stock locations")
    Dim name = "Rack " & Guid.NewGuid().ToString("N").Substring(0, 8)
    OnUI(_form, Function()
                  Dim view = Descendants(screen.Grid).OfType(Of DataGridView)().First()
                  view.Focus()
                  view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells(GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                  view.BeginEdit(True)
                  view.EditingControl.Text = name
                  view.NotifyCurrentCellDirty(True)
                  view.CommitEdit(DataGridViewDataErrorContexts.Commit)
                  ' A click on the tick: the cell's edit begins (where it is taken) and the box toggles.
                  Dim tick = view.CurrentRow.Cells(GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.ISEXCLUDEFROMSTORAGEINVOICING)
                  view.CurrentCell = tick
                  GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New DataGridViewCellEventArgs(tick.ColumnIndex, tick.RowIndex)})
                  Return True
                End Function)
    Press(_form, screen.GridSaveButton)
    Assert.True(CBool(RunSql(_db, "SELECT IsExcludeFromStorageInvoicing FROM dbo.StockLocation WHERE StockLocationName = @p0", name)))
  End Sub

  ''' <summary>Tools → User Options opens on the logged-in user's stored options; a Save of one tick keeps the stored location.</summary>
  <Fact>
  Public Sub UserOptionsShowsTheUsersStoredLocationAndASaveOfOneTickKeepsIt()
    Dim userID = WFSV.CurrentUser.UserID
    Dim locationID = APSV.DataLayer.Location.Get(Nothing).Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONID)
    Assert.True(APSV.DataLayer.DBUser_Options.Save(userID, False, False, locationID).Success)
    Dim fields = OpenDialog(Of GALROREN.Main.Screens.DBUser_Options.Editor.Fields)(Sub() OpenMenuItem("DBUser_Options_Editor"))
    Dim dialog = App.MainForm.CurrentDialog
    Assert.Equal(Of Object)(locationID, OnUI(dialog, Function() fields.DefaultLocationIDComboBox.SelectedValue))
    OnUI(dialog, Function()
                   fields.IsAutoCollapseLeftMenuCheckBox.IsChecked = True
                   Return True
                 End Function)
    Press(dialog, fields.MainSaveButton)
    Assert.Equal(Of Object)(locationID, RunSql(_db, "SELECT DefaultLocationID FROM dbo.DBUser WHERE DBUserID = @p0", userID))
    ' The user's options back as the other tests' window had them.
    Assert.True(APSV.DataLayer.DBUser_Options.Save(userID, False, False, Nothing).Success)
    FilterAutoPopulateHelper.LocationID = Nothing
    WFSV.IsAutoCollapseLeftMenu = False
  End Sub

  ''' <summary>The six digits an authenticator app shows for the secret at a 30-second step (RFC 6238).</summary>
  Private Shared Function Totp(secret As String, timeStep As Long) As String
    Dim counter = BitConverter.GetBytes(timeStep)
    If BitConverter.IsLittleEndian Then Array.Reverse(counter)
    Dim hash = New Security.Cryptography.HMACSHA1(Text.Encoding.UTF8.GetBytes(secret)).ComputeHash(counter)
    Dim offset = hash(hash.Length - 1) And &HF
    Dim binary = ((hash(offset) And &H7F) << 24) Or (CInt(hash(offset + 1)) << 16) Or (CInt(hash(offset + 2)) << 8) Or hash(offset + 3)
    Return (binary Mod 1000000).ToString("000000")
  End Function

  Private Function UserNames() As List(Of String)
    Dim dal = _db.NewDataLayer()
    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password))
    Return dal.DBUser.Get(Nothing).Data.AsEnumerable().Select(Function(r) r.Field(Of String)(GALROREN.Common.DAL.Silos.DBUser.Fields.USERNAME)).ToList()
  End Function

  ''' <summary>Opens a dialog as its menu or list does and gives its fields.</summary>
  Private Function OpenDialog(Of TFields)(open As Action) As TFields
    Return CType(CObj(Ui.OpenDialog(Of TFields)(_form, open).Configuration.Fields), TFields)
  End Function

  ''' <summary>Clicks a menu item and waits for its screen in the dock.</summary>
  Private Function OpenScreen(Of TFields)(menuItem As String) As TFields
    Return Ui.OpenScreen(Of TFields)(_form, Sub() OpenMenuItem(menuItem))
  End Function

  Private Sub OpenMenuItem(menuItem As String)
    Descendants(_form.TopMenu).OfType(Of RadMenu)().SelectMany(Function(m) AllItems(m.Items)).First(Function(i) i.Name = menuItem).PerformClick()
  End Sub

  ''' <summary>Presses a button as a click does; a message box it opens is closed once seen.</summary>
  Private Sub Press(dialog As Control, button As RalnoRo.WinForms.Controls.Buttons.Button)
    dialog.BeginInvoke(New Action(Sub() button.ButtonControl.PerformClick()))
    Thread.Sleep(1500)
    Ui.CloseMessageBoxes(_form)
  End Sub

  Friend Shared Iterator Function AllItems(items As IEnumerable) As IEnumerable(Of RadMenuItem)
    For Each item In items.OfType(Of RadMenuItem)()
      Yield item
      For Each child In AllItems(item.Items)
        Yield child
      Next
    Next
  End Function

End Class
