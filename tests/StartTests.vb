' The program's start (004 MainForm, as My.Forms.MainForm): before the main window shows, it opens the login dialog; the
' test fills and presses the dialog's own fields and button, against the database and the stand-ins of
' DatabaseFixture; then a menu item opens its screen in the dock. The window runs its own message loop
' on a thread of its own (under Xvfb); the test waits on it with bounded waits.
Imports System.Threading
Imports System.Windows.Forms
Imports GALROREN.Main
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports Xunit

<Collection("database")>
Public Class StartTests

  Private ReadOnly _db As DatabaseFixture
  Private _form As GALROREN.Main.Screens.MainForm
  Private _ui As Thread
  Private _loadError As Exception
  Private ReadOnly _loaded As New ManualResetEventSlim()

  Public Sub New(db As DatabaseFixture)
    _db = db
  End Sub

  <Fact>
  Public Sub LoginRefusesAWrongPasswordThenShowsTheMenusOfTheUserWhichOpenTheirScreens()
    Try
      Dim dialog = StartProgram()
      Dim fields = CType(CType(dialog.Configuration, Configuration).Fields, GALROREN.Main.Screens.Login_Instance.Editor.Fields)

      ' Wrong password: the service's message is shown in a message box and the login stays open.
      LogIn(dialog, fields, "not-the-password")
      CloseBox(dialog, Function(f) f.GetType().Name.Contains("MessageBox"))
      Assert.Equal("The username or password is incorrect", fields.VerifyLoginResult.ErrorMessage)
      ' The screen clears the refused password once its message box has closed.
      WaitUntil(Function() OnUI(Of Boolean)(dialog, Function() String.IsNullOrEmpty(CStr(fields.PasswordTextBox.Value))), "the refused password to be cleared")
      Assert.Same(dialog, App.MainForm.CurrentDialog)
      Assert.True(OnUI(Of Boolean)(dialog, Function() dialog.Visible))
      Assert.False(WFSV.IsUserLoggedIn)

      ' Right password: the dialog closes, the user's session starts and the menus are built from
      ' the user's permissions (the Admin role may see every item).
      LogIn(dialog, fields, DatabaseFixture.Password)
      WaitUntil(Function() _loaded.IsSet, "the main window to load")
      Assert.Null(_loadError)
      Dim form = _form
      Assert.Same(form, App.MainForm)
      Dim items = OnUI(form, Function() MenuItemNames(form.TopMenu))
      Assert.Equal(DatabaseFixture.User, WFSV.CurrentUser.UserName)
      Assert.Contains("Asset_List", items)
      Assert.Contains("DBUser_List", items)
      Assert.Contains("ChangePassword", items)
      ' The login is recorded, so the security job does not take the user's database sessions for unauthorised ones.
      Dim unauthorised = GALROREN.Common.Helpers.APSV.DataLayer.UnauthorisedSession.Get()
      Assert.True(unauthorised.Success, unauthorised.ExtendedErrorMessage)
      Assert.DoesNotContain(WFSV.CurrentUser.UserID, unauthorised.Data.AsEnumerable().Select(Function(r) r.Field(Of Integer?)(GALROREN.Common.DAL.Silos.UnauthorisedSession.Fields.DBUSERID)))

      ' A menu item whose screen is in the build opens it in the screen dock, its grid showing the
      ' rows the program saved through its own data layer.
      Dim name = "Manufacturer " & Guid.NewGuid().ToString("N").Substring(0, 8)
      Assert.True(GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer.Save(Nothing, name, "made by the test", Nothing, Nothing).Success)
      OnUI(form, Function()
                   FindMenuItem(form.TopMenu, "Manufacturer_List").PerformClick()
                   Return True
                 End Function)
      Dim grid As RalnoRo.WinForms.Controls.Grids.Grid = Nothing
      WaitUntil(Function() OnUI(form, Function()
                                        Dim window = TryCast(form.ScreenDock.DockWindows("GALROREN.Main.Screens.Manufacturer.List.Configuration"), RalnoRo.WinForms.Layout.Screens.ScreenWindow)
                                        If window Is Nothing OrElse form.ScreenDock.ActiveWindow IsNot window Then Return False
                                        grid = CType(CType(window.Configuration, Configuration).Fields, GALROREN.Main.Screens.Manufacturer.List.Fields).Grid
                                        Return grid.Data IsNot Nothing
                                      End Function), "the Manufacturers screen in the dock")
      Assert.Null(App.MainForm.CurrentDialog)
      Dim names = OnUI(form, Function() grid.Data.AsEnumerable().Select(Function(r) r.Field(Of String)(GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)).ToList())
      Assert.Contains(name, names)
      Assert.True(OnUI(Of Boolean)(form, Function() grid.Visible AndAlso grid.Width > 0 AndAlso grid.Height > 0))

      ' A manufacturer typed into the grid's blank last row (the name, then Tab) is saved by the screen's
      ' Save button and shows, with its new ID, once the grid is reloaded.
      Dim typed = "Typed " & Guid.NewGuid().ToString("N").Substring(0, 8)
      Dim screen = OnUI(form, Function() CType(CType(CType(form.ScreenDock.DockWindows("GALROREN.Main.Screens.Manufacturer.List.Configuration"), RalnoRo.WinForms.Layout.Screens.ScreenWindow).Configuration, Configuration).Fields, GALROREN.Main.Screens.Manufacturer.List.Fields))
      Dim nextCell = OnUI(form, Function()
                   Dim view = Descendants(grid).OfType(Of DataGridView)().First()
                   view.Focus()
                   view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells(GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)
                   view.BeginEdit(True)
                   view.EditingControl.Text = typed
                   view.NotifyCurrentCellDirty(True)
                   ' Tab, as the text box being typed in hands it on
                   Dim tab = Message.Create(view.EditingControl.Handle, &H100, New IntPtr(Keys.Tab), IntPtr.Zero)
                   view.EditingControl.PreProcessMessage(tab)
                   Return view.CurrentCell.OwningColumn.Name
                 End Function)
      Assert.Equal(GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERTEXT, nextCell)
      Assert.True(OnUI(Of Boolean)(form, Function() grid.IsDirty AndAlso screen.GridSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled))
      OnUI(form, Function()
                   screen.GridSaveButton.ButtonControl.PerformClick()
                   Return True
                 End Function)
      WaitUntil(Function() OnUI(form, Function() grid.Data.AsEnumerable().Any(Function(r) r.Field(Of String)(GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME) = typed AndAlso r.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID).HasValue)), "the typed manufacturer in the reloaded grid")
      Dim saved = GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer.Get()
      Assert.True(saved.Success)
      Assert.Single(saved.Data.AsEnumerable().Where(Function(r) r.Field(Of String)(GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME) = typed))
      ' Saved and clean, the grid takes another new row.
      Assert.False(OnUI(Of Boolean)(form, Function() grid.IsDirty OrElse App.MainForm.IsModal))
      Assert.True(OnUI(Of Boolean)(form, Function() Descendants(grid).OfType(Of DataGridView)().First().AllowUserToAddRows))
    Finally
      CloseProgram()
    End Try
  End Sub

  ''' <summary>
  ''' A user with a temporary password (a new user's) is asked for a new one, on Change Password's own boxes,
  ''' before the session goes on; the main window then shows and the new password logs in.
  ''' </summary>
  <Fact>
  Public Sub TemporaryPasswordIsChangedBeforeTheSessionGoesOn()
    Dim name = "tmp" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Dim dal = _db.NewDataLayer()
    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)
    Dim saved = dal.DBUser.Save(Nothing, "Temporary", name & "@localhost", True, Nothing, "TP", name, 3, False, Nothing, Nothing, False, False, Nothing, False, False)
    Assert.True(saved.Success, saved.ExtendedErrorMessage)
    Dim temporary = dal.DBUser.Get(saved.ReturnValue).Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DBUser.Fields.TEMPORARYPASSWORD)
    Try
      Dim dialog = StartProgram()
      LogIn(dialog, CType(CType(dialog.Configuration, Configuration).Fields, GALROREN.Main.Screens.Login_Instance.Editor.Fields), temporary, name)
      CloseBox(_form, Function(f) f.GetType().Name.Contains("MessageBox"))
      For Each answer In {temporary, "Own#Pass-2024", "Own#Pass-2024"}
        CloseBox(_form, Function(f) f.Text = "Change Password", Sub(box)
                                                                   Descendants(box).OfType(Of TextBox)().First().Text = answer
                                                                   Descendants(box).OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                                                                 End Sub)
      Next
      CloseBox(_form, Function(f) f.GetType().Name.Contains("MessageBox"))
      WaitUntil(Function() _loaded.IsSet, "the main window to load")
      Assert.Null(_loadError)
      Assert.Equal(name, WFSV.CurrentUser.UserName)
      Assert.False(WFSV.CurrentUser.IsTemporaryPassword)
      Assert.True(GALROREN.Common.Helpers.SecurityHelper.VerifyLogin(name, "Own#Pass-2024", "test-device", _db.SecurityWebServiceURL).Success)
    Finally
      CloseProgram()
    End Try
  End Sub

  ''' <summary>
  ''' Starts the program's window, pointed at the fixture's stand-ins by its own settings, on a thread of its own
  ''' (Show runs OnLoad, which logs in and builds the menus before it returns), and gives its login dialog.
  ''' </summary>
  Private Function StartProgram() As RalnoRo.WinForms.Layout.Screens.DialogForm
    Environment.SetEnvironmentVariable("GALROREN_DBSERVER", $"127.0.0.1,{_db.Port}")
    Environment.SetEnvironmentVariable("GALROREN_SECURITYWEBSERVICEURL", _db.SecurityWebServiceURL)
    Models.AppInstance.ApplyLocalSettings(MAINFORMSV.AppInstances)
    _ui = New Thread(Sub()
                       Try
                         _form = ProgramMainForm()
                         _form.Show()
                       Catch ex As Exception
                         _loadError = ex
                       Finally
                         _loaded.Set()
                       End Try
                       If _loadError Is Nothing Then Application.Run(_form)
                     End Sub) With {.IsBackground = True}
    _ui.SetApartmentState(ApartmentState.STA)
    _ui.Start()
    Dim dialog As RalnoRo.WinForms.Layout.Screens.DialogForm = Nothing
    WaitUntil(Function()
                dialog = App.MainForm?.CurrentDialog
                Return dialog IsNot Nothing AndAlso dialog.IsHandleCreated AndAlso OnUI(Of Boolean)(dialog, Function() dialog.Visible)
              End Function, "the login dialog")
    Return dialog
  End Function

  ''' <summary>Logged out first, so the window's once-a-minute session check does nothing after the test.</summary>
  Private Sub CloseProgram()
    WFSV.CurrentUser = Nothing
    If _form IsNot Nothing AndAlso _form.IsHandleCreated Then _form.BeginInvoke(New Action(AddressOf _form.Close))
    _ui?.Join(TimeSpan.FromSeconds(10))
  End Sub

  ''' <summary>Waits for a modal box the login opens, answers it (else closes it) and waits until it has gone.</summary>
  Private Shared Sub CloseBox(dialog As Control, match As Func(Of Form, Boolean), Optional answer As Action(Of Form) = Nothing)
    Dim box As Form = Nothing
    WaitUntil(Function()
                box = OnUI(dialog, Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso match(f)))
                Return box IsNot Nothing
              End Function, "a box of the login")
    OnUI(box, Function()
                If answer Is Nothing Then box.Close() Else answer(box)
                Return True
              End Function)
    WaitUntil(Function() OnUI(Of Boolean)(dialog, Function() Application.OpenForms.Cast(Of Form)().All(Function(f) f IsNot box)), "the box to close")
  End Sub

  ''' <summary>
  ''' The window the program starts with and its screens call: My.Forms.MainForm of the program
  ''' (its My.MyProject is Friend), made on the calling (UI) thread as the program makes it.
  ''' </summary>
  Friend Shared Function ProgramMainForm() As GALROREN.Main.Screens.MainForm
    Dim flags = Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
    Dim forms = GetType(GALROREN.Main.Screens.MainForm).Assembly.GetType("GALROREN.Main.Screens.My.MyProject").GetProperty("Forms", flags).GetValue(Nothing)
    Return CType(forms.GetType().GetProperty("MainForm").GetValue(forms), GALROREN.Main.Screens.MainForm)
  End Function

  Private Shared Sub LogIn(dialog As Form, fields As GALROREN.Main.Screens.Login_Instance.Editor.Fields, password As String, Optional user As String = DatabaseFixture.User)
    OnUI(dialog, Function()
                   fields.UserNameTextBox.Value = user
                   fields.PasswordTextBox.Value = password
                   Return True
                 End Function)
    ' The button is enabled again only once the previous login attempt has finished.
    WaitUntil(Function() OnUI(Of Boolean)(dialog, Function() CType(fields.MainSaveButton.ButtonControl, Control).Enabled), "the log in button")
    ' Not waited on: the click runs the login, which may open a modal message box.
    dialog.BeginInvoke(New Action(Sub() fields.MainSaveButton.ButtonControl.PerformClick()))
  End Sub

  Private Shared Function FindMenuItem(menu As Control, name As String) As RadMenuItem
    Dim find As Func(Of IEnumerable, RadMenuItem) = Nothing
    find = Function(items)
             For Each item In items.OfType(Of RadMenuItem)()
               If item.Name = name Then Return item
               Dim child = find(item.Items)
               If child IsNot Nothing Then Return child
             Next
             Return Nothing
           End Function
    Return Descendants(menu).OfType(Of RadMenu)().Select(Function(m) find(m.Items)).First(Function(i) i IsNot Nothing)
  End Function

  ''' <summary>The names of the menu's items, every level.</summary>
  Private Shared Function MenuItemNames(menu As Control) As List(Of String)
    Dim names As New List(Of String)
    Dim add As Action(Of IEnumerable) = Nothing
    add = Sub(items)
            For Each item In items.OfType(Of RadMenuItem)()
              names.Add(item.Name)
              add(item.Items)
            Next
          End Sub
    For Each radMenu In Descendants(menu).OfType(Of RadMenu)()
      add(radMenu.Items)
    Next
    Return names
  End Function

End Class
