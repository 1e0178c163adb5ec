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

  Public Sub New(db As DatabaseFixture)
    _db = db
  End Sub

  <Fact>
  Public Sub LoginRefusesAWrongPasswordThenShowsTheMenusOfTheUserWhichOpenTheirScreens()
    ' The app instance is pointed at the fixture's stand-ins by the program's own settings.
    Environment.SetEnvironmentVariable("GALROREN_DBSERVER", $"127.0.0.1,{_db.Port}")
    Environment.SetEnvironmentVariable("GALROREN_SECURITYWEBSERVICEURL", _db.SecurityWebServiceURL)
    Models.AppInstance.ApplyLocalSettings(MAINFORMSV.AppInstances)

    Dim form As GALROREN.Main.Screens.MainForm = Nothing
    Dim loaded As New ManualResetEventSlim()
    Dim loadError As Exception = Nothing
    ' Show runs OnLoad, which logs in and builds the menus before it returns.
    Dim ui As New Thread(Sub()
                           Try
                             form = ProgramMainForm()
                             form.Show()
                           Catch ex As Exception
                             loadError = ex
                           Finally
                             loaded.Set()
                           End Try
                           If loadError Is Nothing Then Application.Run(form)
                         End Sub) With {.IsBackground = True}
    ui.SetApartmentState(ApartmentState.STA)
    ui.Start()
    Try
      Dim dialog As RalnoRo.WinForms.Layout.Screens.DialogForm = Nothing
      WaitUntil(Function()
                  dialog = App.MainForm?.CurrentDialog
                  Return dialog IsNot Nothing AndAlso dialog.IsHandleCreated AndAlso OnUI(Of Boolean)(dialog, Function() dialog.Visible)
                End Function, "the login dialog")
      Dim fields = CType(CType(dialog.Configuration, Configuration).Fields, GALROREN.Main.Screens.Login_Instance.Editor.Fields)

      ' Wrong password: the service's message is shown in a message box and the login stays open.
      LogIn(dialog, fields, "not-the-password")
      Dim messageBox As Form = Nothing
      WaitUntil(Function()
                  messageBox = OnUI(dialog, Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name.Contains("MessageBox")))
                  Return messageBox IsNot Nothing
                End Function, "the message box of the wrong password")
      Assert.Equal("The username or password is incorrect", fields.VerifyLoginResult.ErrorMessage)
      OnUI(messageBox, Function()
                         messageBox.Close()
                         Return True
                       End Function)
      WaitUntil(Function() OnUI(Of Boolean)(dialog, Function() Application.OpenForms.Cast(Of Form)().All(Function(f) f IsNot messageBox)), "the message box to close")
      ' The screen clears the refused password once its message box has closed.
      WaitUntil(Function() OnUI(Of Boolean)(dialog, Function() String.IsNullOrEmpty(CStr(fields.PasswordTextBox.Value))), "the refused password to be cleared")
      Assert.Same(dialog, App.MainForm.CurrentDialog)
      Assert.True(OnUI(Of Boolean)(dialog, Function() dialog.Visible))
      Assert.False(WFSV.IsUserLoggedIn)

      ' Right password: the dialog closes, the user's session starts and the menus are built from
      ' the user's permissions (the Admin role may see every item).
      LogIn(dialog, fields, DatabaseFixture.Password)
      WaitUntil(Function() loaded.IsSet, "the main window to load")
      Assert.Null(loadError)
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
      ' Logged out first, so the window's once-a-minute session check does nothing after the test.
      WFSV.CurrentUser = Nothing
      If form IsNot Nothing AndAlso form.IsHandleCreated Then form.BeginInvoke(New Action(AddressOf form.Close))
      ui.Join(TimeSpan.FromSeconds(10))
    End Try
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

  Private Shared Sub LogIn(dialog As Form, fields As GALROREN.Main.Screens.Login_Instance.Editor.Fields, password As String)
    OnUI(dialog, Function()
                   fields.UserNameTextBox.Value = DatabaseFixture.User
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
