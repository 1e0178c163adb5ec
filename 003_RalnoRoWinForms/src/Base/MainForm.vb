' Hosts screens as tabbed documents in a Telerik dock and opens other screens as modal dialogs,
' keeping both kinds of Configuration in one cache keyed by the configuration type's full name.
' OpenScreen and OpenDialog either reuse a cached Configuration, re-initialising it with new spawn
' parameters, or create one by reflection, evicting the least recently opened entry once the cache
' is full. Open dialogs are tracked on a shared stack whose top decides CurrentDialog and the
' owner of the next dialog. Navigation queued in NextScreenNavigation runs on Application.Idle,
' and while IsModal is set the form blocks closing, dock changes, tab shortcuts and tab context
' menus. Layout work is wrapped in paired suspend and resume calls to limit repainting.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Views.ViewSection
Imports RalnoRo.WinForms.Menu
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports System.Timers
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking

Namespace Base

    Partial Public MustInherit Class MainForm

#Region " Protected Constants "

        ''' <summary>
        ''' Status bar timer interval: 60000 ms is one minute.
        ''' </summary>
        Protected Const TIMER_INTERVAL_MILLISECONDS As Integer = 60000

#End Region

#Region " Private Constants "

        ''' <summary>
        ''' Cache size at which RemoveReusableScreen evicts an entry before a new Configuration is
        ''' added, so the cache holds at most 30 entries after any add.
        ''' </summary>
        Private Const REUSABLE_SCREEN_LIST_LIMIT As Integer = 30
        ''' <summary>
        ''' Left menu widths in pixels: ExpandLeftMenu uses 200 and CollapseLeftMenu 38, both with
        ''' MIN_HEIGHT as the height.
        ''' </summary>
        Private Const EXPANDED_MENU_PANEL_WIDTH As Integer = 200
        Private Const COLLAPSED_MENU_PANEL_WIDTH As Integer = 38
        Private Const MIN_HEIGHT As Integer = 768

#End Region

#Region " Protected Member Variables "

        ''' <summary>
        ''' Created with a one-minute interval by SetupScreen but not started there.
        ''' </summary>
        Protected statusBarTimer As Timer

#End Region

#Region " Private Member Variables "

        ''' <summary>
        ''' Set by DockStateChanging when the active window leaves the main dock; read and cleared
        ''' by DockStateChanged to decide whether the new floating host is maximized.
        ''' </summary>
        Private _isDraggedFromDock As Boolean = False
        ''' <summary>
        ''' Every screen and dialog Configuration opened so far, keyed by the configuration type's
        ''' FullName, which is also the dock window name; CloseScreen only hides a screen, so its
        ''' entry can be reused.
        ''' </summary>
        Private ReadOnly _reusableScreenList As New Dictionary(Of String, Configuration)
        ''' <summary>
        ''' Read newest first by OpenDialog when a dialog fails, to build AbortDebugInfo.
        ''' </summary>
        Protected ReadOnly _userActivityLog As New List(Of String)

#End Region

#Region " API Declarations "

        ''' <summary>
        ''' Win32 calls used by SelectApplicationWindow to show and focus the process's main window.
        ''' </summary>
        Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As Integer) As Integer
        Public Declare Function ShowWindow Lib "user32.dll" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' While True the form refuses to close, cancels dock state changes and tab closes,
        ''' disables tab context menu items and ignores tab shortcut keys.
        ''' </summary>
        Public Property IsModal As Boolean = False
        ''' <summary>
        ''' When True, OnFormClosing cancels the close without showing any message.
        ''' </summary>
        Public Property IsLocked As Boolean
        ''' <summary>
        ''' Lets OnFormClosing close all screens even while IsModal is set.
        ''' </summary>
        Public Property IsAutoLogOutInProgress As Boolean = False
        Public Property IsAutoLogOutConfirmationVisible As Boolean = False

        Public Shared Property DialogIcon As Icon

        ''' <summary>
        ''' Owner for the next modal dialog: the form of the topmost open dialog, or this form when
        ''' no dialog is open.
        ''' </summary>
        Public ReadOnly Property CurrentForm As Form
            Get
                Return If(CurrentDialog IsNot Nothing, CurrentDialog.FindForm(), FindForm())
            End Get
        End Property

        ''' <summary>
        ''' Shared by all instances. A ConcurrentStack enumerates from the most recently pushed
        ''' item, so First is the dialog opened last; OpenDialog pushes and DeregisterOpenDialog
        ''' pops.
        ''' </summary>
        Private Shared ReadOnly _openDialogs As New ConcurrentStack(Of DialogForm)

        ''' <summary>
        ''' Nothing when no dialog is open; Application_Idle uses this to hold back queued
        ''' navigation until every dialog has closed.
        ''' </summary>
        Public ReadOnly Property CurrentDialog As DialogForm
            Get
                Return If(_openDialogs.IsEmpty, Nothing, _openDialogs.First)
            End Get
        End Property

        ''' <summary>
        ''' Navigation carried out by Application_Idle. OpenScreen and OpenDialog clear it as soon
        ''' as they start, so a value set while they run stays queued for the next idle pass.
        ''' </summary>
        Public Property NextScreenNavigation As Models.NavigationItem = Nothing
        ''' <summary>
        ''' Control after which focus moves in the current dialog on the next idle pass; cleared
        ''' once used.
        ''' </summary>
        Public Property SelectNextControlFrom As Control = Nothing

#End Region

#Region " Constructors "

        Protected Sub New()
            ' A derived form registers itself as the application's main form as soon as it is
            ' constructed.
            App.MainForm = Me
        End Sub

#End Region

#Region " Form Events "

        ''' <summary>
        ''' Must run once the dock exists; hooking Application.Idle is what makes
        ''' NextScreenNavigation and SelectNextControlFrom take effect.
        ''' </summary>
        Public Sub SetupScreen()
            statusBarTimer = New Timer With {.Interval = TIMER_INTERVAL_MILLISECONDS}

            ' Removing each context menu handler before adding it keeps a single subscription if
            ' SetupScreen runs more than once.
            RemoveHandler _ScreenDock.GetService(Of ContextMenuService).ContextMenuDisplaying, AddressOf ContextMenuDisplaying
            AddHandler _ScreenDock.GetService(Of ContextMenuService).ContextMenuDisplaying, AddressOf ContextMenuDisplaying
            AddHandler Application.Idle, AddressOf Application_Idle
            RemoveHandler _ScreenDock.GetService(Of ContextMenuService).ContextMenuItemClicked, AddressOf ContextMenuClicked
            AddHandler _ScreenDock.GetService(Of ContextMenuService).ContextMenuItemClicked, AddressOf ContextMenuClicked
        End Sub

        Private Sub ContextMenuClicked(sender As Object, e As ContextMenuItemClickEventArgs)

            ' Item names are those of the dock's built-in tab context menu; drawing is suspended
            ' so that closing several tabs repaints only once.
            Select Case e.Item.Name
                Case "CloseAll"
                    _ScreenDock.SuspendDrawing
                    _ScreenDock.CloseAllWindows()
                    _ScreenDock.ResumeDrawing
                    _ScreenDock.Refresh()

                Case "CloseAllButThis"
                    _ScreenDock.SuspendDrawing
                    ' Walks backwards so the indexes still to be visited stay valid if closing a
                    ' window shrinks DockWindows. Windows are matched by name, which is unique per
                    ' configuration type, and each one is cast to ScreenWindow.
                    For i As Integer = (_ScreenDock.DockWindows.Count - 1) To 0 Step -1
                        If _ScreenDock.DockWindows(i).Name <> e.DockWindow.Name Then
                            CloseScreen(DirectCast(_ScreenDock.DockWindows(i), ScreenWindow).Configuration)
                        End If
                    Next
                    _ScreenDock.ResumeDrawing
                    _ScreenDock.Refresh()
            End Select
        End Sub

        Private Sub ContextMenuDisplaying(sender As Object, e As ContextMenuDisplayingEventArgs)
            ' Only document tab menus are changed; other menu types stay as the dock builds them.
            If e.MenuType = ContextMenuType.DockWindow Then
                If TypeOf (e.DockWindow.DockTabStrip) Is DocumentTabStrip Then
                    For i As Integer = 0 To e.MenuItems.Count - 1
                        Dim item As RadMenuItemBase = e.MenuItems(i)
                        ' With a single tab, Close All and Close All But This are hidden, so one
                        ' open screen offers only the plain close item.
                        If _ScreenDock.DockWindows.Count = 1 AndAlso (item.Name = "CloseAll" Or item.Name = "CloseAllButThis") Then
                            item.Visibility = ElementVisibility.Collapsed
                        End If

                        ' New tab group items and separators are always hidden, so tabs stay in
                        ' one strip.
                        If item.Name = "NewHTabGroup" OrElse item.Name = "NewVTabGroup" OrElse TypeOf item Is RadMenuSeparatorItem Then
                            item.Visibility = ElementVisibility.Collapsed
                        End If

                        ' While a screen is modal, every item left visible is shown disabled.
                        If IsModal Then
                            item.Enabled = False
                        End If
                    Next
                End If
            End If
        End Sub

        Private Sub Application_Idle(sender As Object, e As EventArgs)
            ' Navigation waits while any dialog is open and is retried on each idle pass until the
            ' dialog stack is empty.
            If NextScreenNavigation IsNot Nothing AndAlso CurrentDialog Is Nothing Then
                If NextScreenNavigation.IsDialog Then
                    ' OpenDialog blocks until the dialog closes and clears NextScreenNavigation
                    ' when it starts, so on return the value is Nothing unless the dialog queued
                    ' more navigation.
                    OpenDialog(NextScreenNavigation.ConfigurationType, NextScreenNavigation.SpawnParameters)

                    ' The active screen is refreshed only when the dialog queued nothing else, so
                    ' the screen behind the dialog reloads once.
                    If NextScreenNavigation Is Nothing AndAlso _ScreenDock.ActiveWindow IsNot Nothing Then CType(_ScreenDock.ActiveWindow, ScreenWindow).Configuration.Refresh()
                Else
                    OpenScreen(NextScreenNavigation.ConfigurationType, NextScreenNavigation.SpawnParameters)
                End If
            End If

            ' Focus moves only after the top dialog has finished initialising. SelectNextControl
            ' goes forward over tab-stop controls, including nested ones, and wraps at the end.
            If CurrentDialog IsNot Nothing AndAlso CurrentDialog.Configuration.IsInitialised Then
                If SelectNextControlFrom IsNot Nothing Then
                    CurrentDialog.Configuration.DialogForm.SelectNextControl(SelectNextControlFrom, True, True, True, True)
                    SelectNextControlFrom = Nothing
                End If
            End If
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ' The form stays hidden during load; this method never shows it.
            Visible = False
            ' Double-click is turned off on the dock root here and on each tab strip in
            ' InitialiseTabStrip.
            ScreenDock.RootElement.DoubleClickEnabled = False
            ' Loads the theme package from an embedded resource, makes it the application theme
            ' and applies it to the controls already created.
            ThemeResolutionService.LoadPackageResource("RalnoRo.WinForms.CustomOffice2010Silver.tssp")
            ThemeResolutionService.ApplicationThemeName = "CustomOffice2010Silver"
            ThemeResolutionService.ApplyThemeToControlTree(Me, "CustomOffice2010Silver")
        End Sub

        Private Sub DockStateChanging(sender As Object, e As DockStateChangingEventArgs) Handles ScreenDock.DockStateChanging
            ' A modal screen must stay where it is, so every dock state change is cancelled.
            If IsModal Then
                e.Cancel = True
            Else
                ' Floating and Docked targets are refused. Other changes go ahead and, when the
                ' active window is not already floating, are recorded as a drag out of the main
                ' dock.
                If e.NewDockState = DockState.Floating Or e.NewDockState = DockState.Docked Then
                    e.Cancel = True
                Else
                    If ScreenDock.ActiveWindow IsNot Nothing AndAlso ScreenDock.ActiveWindow.FloatingParent Is Nothing Then
                        _isDraggedFromDock = True
                    End If
                End If
            End If
        End Sub

        Private Sub DockStateChanged(sender As Object, ev As EventArgs)
            ' A window moved into a new floating host has a tab strip that needs the same set-up
            ' as the main one.
            SetupTabStrips

            If ScreenDock.ActiveWindow.FloatingParent IsNot Nothing Then

                ' A floating host gets the main form's icon and the application title and snaps to
                ' screen edges. It is maximized only when the window was dragged out of the main
                ' dock, not when it moved between floating hosts.
                ScreenDock.ActiveWindow.FloatingParent.Icon = Icon
                ScreenDock.ActiveWindow.FloatingParent.Text = WFSV.AppTitle
                ScreenDock.ActiveWindow.FloatingParent.SnapToScreen = True

                If _isDraggedFromDock Then
                    ScreenDock.ActiveWindow.FloatingParent.WindowState = FormWindowState.Maximized
                End If
            End If

            ' Cleared after every change so the flag never carries over to a later move.
            _isDraggedFromDock = False
        End Sub

        Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
            ' Only F1 to F12, Alt+L, Alt+F, Alt+C, Alt+S and Control with the close-tab key are
            ' forwarded to the active screen; every other key is left to the focused control.
            If e.KeyCode = Keys.F1 Or e.KeyCode = Keys.F2 Or e.KeyCode = Keys.F3 Or e.KeyCode = Keys.F4 Or _
                e.KeyCode = Keys.F5 Or e.KeyCode = Keys.F6 Or e.KeyCode = Keys.F7 Or e.KeyCode = Keys.F8 Or _
                e.KeyCode = Keys.F9 Or e.KeyCode = Keys.F10 Or e.KeyCode = Keys.F11 Or e.KeyCode = Keys.F12 Or _
                (e.KeyCode = Keys.L And e.Alt) Or (e.KeyCode = Keys.F And e.Alt) Or (e.KeyCode = Keys.C And e.Alt) Or _
                (e.KeyCode = Keys.S And e.Alt) Or _
                (e.KeyCode = WFSV.CloseTabKeys And e.Control) Then
                PassThroughKeyDown(e)
            End If
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            ' Base handlers run first; the checks below may still cancel the close.
            MyBase.OnFormClosing(e)

            ' A locked application cannot be closed by the user at all.
            If IsLocked Then
                e.Cancel = True
            Else
                ' If a screen is open which prevents the closing of the application
                If IsModal AndAlso Not IsAutoLogOutInProgress Then
                    ' The user must save or cancel the modal screen first; an automatic logout
                    ' skips this prompt and closes everything.
                    MessageBoxHelper.ShowOK("There are unsaved changes on the current screen." & vbCrLf & _
                                            "Please Save or Cancel changes " & _
                                            "before closing the application.")
                    e.Cancel = True
                Else
                    CloseAllScreens()
                End If
            End If
        End Sub

        Public Sub MenuExpandButton_Click() Handles MenuExpandButton.Click
            ExpandLeftMenu()
        End Sub

        ''' <summary>
        ''' ResizeBegin and ResizeEnd bracket a user drag-resize, so layout of the active screen and
        ''' main panels stays suspended for the whole drag and runs once at the end.
        ''' </summary>
        Private Sub MainForm_ResizeBegin(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeBegin
            SuspendDrawing()
        End Sub

        Private Sub MainForm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
            ResumeDrawing()
        End Sub

        ''' <summary>
        ''' Called by OpenScreen and OpenDialog after a failure has been recorded on the
        ''' configuration. In OpenScreen the configuration may be Nothing if it failed before
        ''' creating one. The base does nothing.
        ''' </summary>
        Public Overridable Sub ScreenCriticalError(ByVal configuration As Configuration)
            ' This event can optionally be overridden in derived classes
        End Sub

#End Region

#Region " Public Methods "

        Public MustOverride Sub LogHandledWindowsException(ByVal eventName As String, ByVal userErrorMessage As String, Optional ByVal parameterText As String = Nothing, Optional ByVal ex As Exception = Nothing)

        Public Sub PassThroughKeyDown(ByVal key As KeyEventArgs)
            ' Keys go only to the active tab, and only when that tab has a cached configuration.
            If _ScreenDock.ActiveWindow IsNot Nothing AndAlso _reusableScreenList.ContainsKey(_ScreenDock.ActiveWindow.Name) Then
                Dim configuration As Configuration = _reusableScreenList(_ScreenDock.ActiveWindow.Name)

                If configuration IsNot Nothing Then
                    ' Every key except Control plus the close-tab key is handed to the screen and
                    ' marked handled, so only that combination reaches the tab shortcut checks
                    ' below.
                    If Not (key.KeyCode = WFSV.CloseTabKeys And key.Control) Then
                        configuration.KeyDown(key)
                        key.Handled = True
                        Exit Sub
                    End If
                End If

                ' A modal screen cannot be closed or left by keyboard.
                If IsModal Then Exit Sub

                ' Each modifier's pressed state must equal its presence in the configured mask.
                ' With CloseTabModifiers = Control, Ctrl+key matches, but Ctrl+Shift+key fails
                ' because Shift is pressed while the mask lacks it.
                If key.Control = ((WFSV.CloseTabModifiers And Keys.Control) = Keys.Control) AndAlso
                   key.Shift = ((WFSV.CloseTabModifiers And Keys.Shift) = Keys.Shift) AndAlso
                   key.Alt = ((WFSV.CloseTabModifiers And Keys.Alt) = Keys.Alt) AndAlso
                   WFSV.CloseTabKeys = key.KeyCode Then
                    If TypeOf (ScreenDock.ActiveWindow) Is ScreenWindow Then
                        ' Pending window messages are processed before the tab is hidden.
                        Application.DoEvents()
                        CloseScreen(configuration)
                    End If
                End If

                ' The next-tab and previous-tab shortcuts use the same exact-modifier rule and ask
                ' the screen's configuration to move its own selection.
                If key.Control = ((WFSV.NextTabModifiers And Keys.Control) = Keys.Control) AndAlso
                   key.Shift = ((WFSV.NextTabModifiers And Keys.Shift) = Keys.Shift) AndAlso
                   key.Alt = ((WFSV.NextTabModifiers And Keys.Alt) = Keys.Alt) AndAlso
                   WFSV.NextTabKeys = key.KeyCode Then
                    configuration.SelectNext
                End If

                If key.Control = ((WFSV.PrevTabModifiers And Keys.Control) = Keys.Control) AndAlso
                        key.Shift = ((WFSV.PrevTabModifiers And Keys.Shift) = Keys.Shift) AndAlso
                        key.Alt = ((WFSV.PrevTabModifiers And Keys.Alt) = Keys.Alt) AndAlso
                        WFSV.PrevTabKeys = key.KeyCode Then
                    configuration.SelectPrevious
                End If
            End If
        End Sub

        ''' <summary>
        ''' isMenuRequest tells a menu reselect of an open screen, which keeps its state, apart from
        ''' navigation into it, which re-initialises it with new spawn parameters.
        ''' </summary>
        Public Sub OpenScreen(ByVal configurationType As Type, ByVal spawnParameters As ISpawnParameters, Optional ByVal isMenuRequest As Boolean = False)
            Dim configuration As Configuration = Nothing
            Dim isInitialized As Boolean = False

            ' Every path, including the early exit and failures, ends in the Finally block, which
            ' hides the hourglass and resumes drawing.
            MousePointerHelper.ShowUIHourGlass()

            WFSV.LogUserActivity(String.Format("{0} Screen Opened", configurationType.FullName))

            ' This should help stop reported cases where ufds are closing and the layout looks odd
            _ScreenDock.SuspendDrawing
            Try
                Try
                    ' Cleared first, so navigation that a screen queues during initialisation is
                    ' handled on a later idle pass.
                    NextScreenNavigation = Nothing

                    'if you open the screen through the menu item while it is already open:
                    If IsScreenOpen(configurationType.FullName) Then

                        'You will get the screen that is already open, not a new one
                        If isMenuRequest Then
                            ' Menu reselect: the existing tab is activated and refreshed in LRU
                            ' order only. Exit Sub still runs Finally, but configuration is still
                            ' Nothing there, so PostShowScreen is skipped.
                            _reusableScreenList(configurationType.FullName).LastOpened = Now
                            _ScreenDock.DockWindows(configurationType.FullName).Select()
                            Exit Sub
                        Else 'If you are trying to reload with new parameters: (this should not be allowed by default)
                            ' Navigation into an open screen re-initialises the same instance with
                            ' the new parameters instead of opening a second tab.
                            configuration = _reusableScreenList(configurationType.FullName)

                            ' We disable OnDockStateChanged so that when control is given to a new screen
                            ' that is not maximized OnDockStateChange is not called.
                            ScreenDock.IgnoreChangedEvent = True

                            ' Remembers the tab being left as the dock's last screen.
                            If _ScreenDock.ActiveWindow IsNot Nothing Then _ScreenDock.LastScreen = _ScreenDock.ActiveWindow.Name
                            ' Abort state from an earlier run is cleared so the flags reflect only
                            ' this initialisation.
                            configuration.IsAborted = False
                            configuration.IsAbortAndClose = False
                            configuration.UserAbortErrorMessage = Nothing
                            configuration.AbortErrorMessage = Nothing
                            configuration.AbortException = Nothing

                            InitialiseAgain(configuration, spawnParameters)
                            configuration.LastOpened = Now

                            ScreenDock.IgnoreChangedEvent = False
                        End If
                    End If

                    'If the above is true we already have the configuration and we should not run again
                    If configuration Is Nothing Then
                        'If the screen has already been opened before:
                        If _reusableScreenList.ContainsKey(configurationType.FullName) Then
                            'Getting the cached version of the screen:
                            configuration = _reusableScreenList(configurationType.FullName)

                            ' We disable OnDockStateChanged so that when control is given to a new screen
                            ' that is not maximized OnDockStateChange is not called.
                            ScreenDock.IgnoreChangedEvent = True

                            ' Reached for a screen that is cached but has no open tab, because
                            ' closing only hid it; it gets the same abort reset and
                            ' re-initialisation as an open screen.
                            configuration.IsAborted = False
                            configuration.IsAbortAndClose = False
                            configuration.UserAbortErrorMessage = Nothing
                            configuration.AbortErrorMessage = Nothing
                            configuration.AbortException = Nothing

                            ' Each time a screen is reopened from the reusable screen list it is
                            ' re-initialized with the spawn parameters to set the initial values
                            InitialiseAgain(configuration, spawnParameters)
                            configuration.LastOpened = Now

                            ScreenDock.IgnoreChangedEvent = False
                        Else
                            'Brand new instance, so we create a new one
                            configuration = DirectCast(Activator.CreateInstance(configurationType), Configuration)
                            configuration.FullName = configurationType.FullName

                            ' We disable OnDockStateChanged so that when control is given to a new screen
                            ' that is not maximized OnDockStateChange is not called.
                            ScreenDock.IgnoreChangedEvent = True

                            configuration.Initialise(spawnParameters)

                            ' An initialisation that asks to abort becomes an exception so that
                            ' the Catch block records it. The instance is not cached yet, so the
                            ' next open starts from scratch.
                            If configuration.IsAbortAndClose Then
                                Throw New Exception(configuration.AbortErrorMessage)
                            End If

                            configuration.LastOpened = Now

                            ScreenDock.IgnoreChangedEvent = False

                            ' The window is named by the type's full name, which is how
                            ' IsScreenOpen and DockWindows lookups find it.
                            configuration.ScreenWindow = New ScreenWindow(configurationType.FullName, configuration.ScreenTitle) With {.ScreenPanel = configuration.GetScreenView(), .Configuration = configuration}

                            ' Eviction runs before the add, so the cache never exceeds
                            ' REUSABLE_SCREEN_LIST_LIMIT.
                            RemoveReusableScreen()
                            _reusableScreenList.Add(configurationType.FullName, configuration)

                            ' Docking the panel within the user control
                            configuration.ScreenWindow.ScreenPanel.Dock = DockStyle.Fill
                            configuration.ScreenWindow.Controls.Add(configuration.ScreenWindow.ScreenPanel)

                            ' Marks a first initialisation, for which initial permissions are
                            ' applied below.
                            isInitialized = True
                        End If
                    End If

                    'Creating a "Docking" tab for the window itself
                    If Not IsScreenOpen(configuration.ScreenWindow.Name) Then
                        _ScreenDock.IgnoreChangedEvent = True

                        If _ScreenDock.ActiveWindow IsNot Nothing Then _ScreenDock.LastScreen = _ScreenDock.ActiveWindow.Name
                        _ScreenDock.AddDocument(configuration.ScreenWindow)
                        ' Gives a newly created tab strip its scroll buttons and styling.
                        SetupTabStrips

                        _ScreenDock.IgnoreChangedEvent = False
                    End If

                    ' Now activate the window
                    _ScreenDock.IgnoreChangedEvent = True

                    _ScreenDock.ActivateWindow(configuration.ScreenWindow)
                    _ScreenDock.IgnoreChangedEvent = False

                    ' Clearing InitialControl before SelectInitialControl lets the configuration
                    ' choose the control for this opening instead of reusing the last one.
                    configuration.InitialControl = Nothing
                    configuration.SelectInitialControl()

                    ' Permissions are applied once per instance; reused instances keep the ones
                    ' applied when they were created.
                    If isInitialized Then configuration.ApplyInitialPermissions()

                    configuration.ShowScreen()

                Catch objException As Exception
                    ' The failure may have left change events suppressed, so they are turned back
                    ' on first.
                    ScreenDock.IgnoreChangedEvent = False
                    If configuration IsNot Nothing Then configuration.SetAbortAndClose(objException)

                    ' If the failing configuration is also the top dialog, its stack entry is
                    ' popped so CurrentDialog no longer points at it.
                    If CurrentDialog?.Configuration Is configuration Then
                        DeregisterOpenDialog()
                    End If

                    ScreenCriticalError(configuration)
                End Try
            Finally
                MousePointerHelper.HideUIHourGlass()
                ' Drawing resumes on the screen's tab strip and the dock even after a failure; the
                ' left menu then collapses when auto-collapse is on.
                If configuration IsNot Nothing AndAlso configuration.ScreenWindow IsNot Nothing AndAlso configuration.ScreenWindow.DockTabStrip IsNot Nothing _
                    Then configuration.ScreenWindow.DockTabStrip.ResumeDrawing
                _ScreenDock.ResumeDrawing
                ScreenDock.Refresh()
                If WFSV.IsAutoCollapseLeftMenu Then CollapseLeftMenu()

                ' PostShowScreen runs only after a show that did not abort, and only once drawing
                ' has resumed.
                If configuration IsNot Nothing AndAlso Not configuration.IsAbortAndClose Then
                    configuration.PostShowScreen()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Initialises a reused screen as a new one is: a new screen's tabs have no windows yet, so its tab
        ''' selection raises no TabChanged; a reused screen's would refresh it before ShowScreen resets it.
        ''' </summary>
        Private Shared Sub InitialiseAgain(configuration As Configuration, spawnParameters As ISpawnParameters)
            ' The previous value is restored in Finally, so a nested call keeps the outer setting
            ' and a failing Initialise does not leave events suppressed.
            Dim isSuppressed = WFSV.IsSuppressEvents
            WFSV.IsSuppressEvents = True
            Try
                configuration.Initialise(spawnParameters)
            Finally
                WFSV.IsSuppressEvents = isSuppressed
            End Try
        End Sub

        ''' <summary>
        ''' Shows the screen modally and blocks until it closes, returning its DialogResult and
        ''' fields; any abort yields DialogResult.Abort.
        ''' </summary>
        Public Function OpenDialog(ByVal configurationType As Type, ByVal spawnParameters As ISpawnParameters) As ScreenResult
            Dim configuration As Configuration
            Dim isInitialized As Boolean = False

            MousePointerHelper.ShowUIHourGlass()

            WFSV.LogUserActivity(String.Format("{0} Dialog Opened", configurationType.FullName))

            Try
                NextScreenNavigation = Nothing

                'If the screen has already been opened before:
                If _reusableScreenList.ContainsKey(configurationType.FullName) Then
                    'Getting the cached version of the screen:
                    configuration = _reusableScreenList(configurationType.FullName)

                    ' A cached dialog that is still visible is hidden first. If it is also the top
                    ' entry of the dialog stack, that entry is popped so the dialog can be shown
                    ' again.
                    If configuration.DialogForm.Visible Then
                        configuration.DialogForm.Visible = False

                        'To dispose of the common issue of a user pressing return within a numeric textbox causing 2 dialog to open on top of each other and user not being able to click on the OK button
                        If Not _openDialogs.IsEmpty AndAlso _openDialogs.First Is configuration.DialogForm Then
                            ' TryPopRange with a one-element array pops only the top entry; the
                            ' array's content just sets how many items are popped.
                            _openDialogs.TryPopRange({_openDialogs.First})
                        End If
                    End If

                    configuration.IsAborted = False
                    configuration.IsAbortAndClose = False
                    configuration.UserAbortErrorMessage = Nothing
                    configuration.AbortErrorMessage = Nothing
                    configuration.AbortException = Nothing

                    ' Each time a screen is reopened from the reusable screen list it is
                    ' re-initialized with the spawn parameters to set the initial values
                    configuration.Initialise(spawnParameters)

                    ' An abort during initialisation returns at once, with no fields and no error
                    ' reporting.
                    If configuration.IsAbortAndClose Then
                        Return New ScreenResult With {.Result = DialogResult.Abort, .Fields = Nothing}
                    End If

                    configuration.LastOpened = Now
                Else
                    'Brand new instance, so we create a new one
                    configuration = DirectCast(Activator.CreateInstance(configurationType), Configuration)
                    configuration.FullName = configurationType.FullName
                    configuration.Initialise(spawnParameters)

                    If configuration.IsAbortAndClose Then
                        Return New ScreenResult With {.Result = DialogResult.Abort, .Fields = Nothing}
                    End If

                    configuration.LastOpened = Now

                    ' Creating the view for the screen
                    configuration.DialogForm = New DialogForm(configuration.DialogWidth, configuration.DialogHeight) With {.KeyPreview = True, .ScreenPanel = configuration.GetScreenView(), .Configuration = configuration}

                    RemoveReusableScreen()
                    _reusableScreenList.Add(configurationType.FullName, configuration)

                    ' Docking the panel within the user control
                    configuration.DialogForm.ScreenPanel.Dock = DockStyle.Fill
                    configuration.DialogForm.Controls.Add(configuration.DialogForm.ScreenPanel)

                    isInitialized = True
                End If

                ' Taken before the push below, so the owner is the previously topmost dialog or
                ' the main form.
                Dim parentForm As Form = CurrentForm

                Try
                    ' A dialog still on the stack has not finished its last ShowDialog; opening it
                    ' again is refused through the Catch block.
                    If _openDialogs.Contains(configuration.DialogForm) Then
                        Throw New Exception("An error occurred while opening the screen: The previous instance of the screen did not close properly. " &
                                            $"Please try again or restart {WFSV.AppTitle}.")
                    End If

                    If isInitialized Then configuration.ApplyInitialPermissions()

                    ' display dialog
                    configuration.InitialControl = Nothing
                    configuration.ShowScreen()
                    If configuration.IsAbortAndClose Then
                        Return New ScreenResult With {.Result = DialogResult.Abort, .Fields = Nothing}
                    End If
                    ' Pushed just before ShowDialog so CurrentDialog and CurrentForm refer to it
                    ' while it is shown. ShowDialog blocks here until the dialog closes, and
                    ' nothing in this method pops the entry afterwards.
                    _openDialogs.Push(configuration.DialogForm)
                    Return New ScreenResult With {.Result = configuration.DialogForm.ShowDialog(parentForm), .Fields = configuration.Fields, .HasRowVersionValidation = configuration.HasRowVersionValidation}
                Catch ex As Exception
                    ' A failure the configuration has not already recorded is stored together with
                    ' the user activity log in reverse order, newest first; a log of A, B, C gives
                    ' C, B, A joined by line breaks.
                    If Not configuration.IsAbortAndClose Then
                        configuration.IsAbortAndClose = True
                        configuration.AbortException = ex

                        configuration.AbortDebugInfo = String.Join(vbCrLf, _userActivityLog.ToArray.Reverse())
                    End If

                    ScreenCriticalError(configuration)

                    ' After reporting, the abort state is cleared and the dialog closed; the
                    ' returned result carries no fields.
                    configuration.ClearAbortAndClose()
                    configuration.DialogForm?.Close()
                    Return New ScreenResult With {.Result = DialogResult.Abort}
                End Try
            Finally
                MousePointerHelper.HideUIHourGlass()
            End Try
        End Function

        ''' <summary>
        ''' Pops whatever is on top of the stack, not one particular dialog; does nothing on an
        ''' empty stack.
        ''' </summary>
        Public Shared Sub DeregisterOpenDialog()
            If _openDialogs.IsEmpty Then Exit Sub

            ' This shouldn't get called very often so there is no need to make this more performant by using CAS loops
            _openDialogs.TryPopRange({_openDialogs.First})
        End Sub

        Public Sub CloseAllScreens()
            _ScreenDock.CloseAllWindows()
        End Sub

        ''' <summary>
        ''' Screens are hidden rather than disposed, so the cached Configuration and its window can
        ''' be reopened. For a dialog, setting DialogResult closes a form shown with ShowDialog.
        ''' </summary>
        Public Shared Sub CloseScreen(ByVal configuration As Configuration)
            configuration.IsContentShowing = False

            If configuration.ScreenWindow IsNot Nothing Then
                If configuration.ScreenWindow.DockTabStrip IsNot Nothing Then configuration.ScreenWindow.DockTabStrip.ResumeDrawing
                configuration.ScreenWindow.Hide()
            ElseIf configuration.DialogForm IsNot Nothing Then
                configuration.DialogForm.DialogResult = DialogResult.Cancel
            End If
        End Sub

        Public Sub CloseScreen(ByVal type As Type)
            ' Does nothing when no tab of that type is open; dialogs are never found this way
            ' because they are not dock windows.
            If IsScreenOpen(type.FullName) Then
                Dim configuration As Configuration = _reusableScreenList(type.FullName)

                CloseScreen(configuration)
            End If
        End Sub

        ''' <summary>
        ''' Linear search of dock windows by name. Names are configuration type full names, so at
        ''' most one tab per type is expected.
        ''' </summary>
        Public Function IsScreenOpen(ByVal screenName As String) As Boolean
            Dim screenFound As Boolean = False

            For Each window As DockWindow In _ScreenDock.DockWindows
                If window.Name = screenName Then
                    screenFound = True
                    Exit For
                End If
            Next

            Return screenFound
        End Function

        Protected Sub OnDockWindowClosing(ByVal sender As Object, ByVal e As DockWindowCancelEventArgs) Handles ScreenDock.DockWindowClosing
            ' Same rule as closing the application: the tab of a modal screen cannot be closed.
            If IsModal Then
                MessageBoxHelper.ShowOK("There are unsaved changes on the current screen." & vbCrLf & _
                                        "Please Save or Cancel changes " & _
                                        "before closing the application.")
                e.Cancel = True
            End If
        End Sub

        Public Sub SelectApplicationWindow()
            Dim currentProcess As Process = Process.GetCurrentProcess()

            ' 3 asks Windows to show the window maximized; the window is then brought to the
            ' foreground.
            ShowWindow(currentProcess.MainWindowHandle, 3)
            SetForegroundWindow(currentProcess.MainWindowHandle)
        End Sub

        ''' <summary>
        ''' Every tab, the active one included, is disabled for ReadOnly and enabled for any other
        ''' permission; each dock window is cast to ScreenWindow.
        ''' </summary>
        Public Sub SetNonActiveWindows(ByVal permissionType As PermissionType)
            For Each window As ScreenWindow In ScreenDock.DockWindows
                window.TabStripItem.Enabled = permissionType <> PermissionType.ReadOnly
            Next
        End Sub

        Public Sub ResetAllWindows()
            For Each window As ScreenWindow In ScreenDock.DockWindows
                window.TabStripItem.Enabled = True
            Next
        End Sub

        Public Sub ResetTabFilterEventTally()
            If ScreenDock Is Nothing OrElse ScreenDock.ActiveWindow Is Nothing Then Exit Sub

            ' Uses the active tab's cached configuration, so its filter event tally starts
            ' counting again from its reset state.
            Dim configuration As Configuration = _reusableScreenList(_ScreenDock.ActiveWindow.Name)

            If configuration Is Nothing Then Exit Sub

            configuration.TabFilterEventTally.Reset()
        End Sub

        Public Sub CollapseFilterPanel(ByVal isContentShowing As Boolean)
            ' The content panel is hidden while column widths change and ends with the visibility
            ' given by isContentShowing.
            Dim mainPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(View.CONTENT_PANEL)

            If mainPanel Is Nothing Then Exit Sub

            mainPanel.Visible = False
            Dim expandedColumn As ColumnStyle = App.MainForm.ScreenDock.GetColumnByLayoutPanel(View.EXPANDED_FILTER_PANEL)
            Dim collapsedColumn As ColumnStyle = App.MainForm.ScreenDock.GetColumnByLayoutPanel(View.COLLAPSED_FILTER_PANEL)

            ' Collapsed widths are 0 for the expanded filter column and 40 for the collapsed one;
            ' ExpandFilterPanel uses 215 and 0.
            If expandedColumn IsNot Nothing Then expandedColumn.Width = 0
            If collapsedColumn IsNot Nothing Then collapsedColumn.Width = 40

            mainPanel.Visible = isContentShowing
        End Sub

        Public Sub ExpandFilterPanel(ByVal isContentShowing As Boolean)
            Dim mainPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(View.CONTENT_PANEL)

            If mainPanel Is Nothing Then Exit Sub

            mainPanel.Visible = False
            Dim expandedColumn As ColumnStyle = App.MainForm.ScreenDock.GetColumnByLayoutPanel(View.EXPANDED_FILTER_PANEL)
            Dim collapsedColumn As ColumnStyle = App.MainForm.ScreenDock.GetColumnByLayoutPanel(View.COLLAPSED_FILTER_PANEL)

            If expandedColumn IsNot Nothing Then expandedColumn.Width = 215
            If collapsedColumn IsNot Nothing Then collapsedColumn.Width = 0

            mainPanel.Visible = isContentShowing
        End Sub

        ''' <summary>
        ''' Closes the active screen and drops it from the cache, so the next OpenScreen builds it afresh.
        ''' </summary>
        Public Sub ExpireNextView()
            ' Works on the active tab only. The disposed instance leaves the cache, so OpenScreen
            ' creates a new one next time.
            If ScreenDock.ActiveWindow Is Nothing Then Exit Sub

            Dim key As String = ScreenDock.ActiveWindow.Name

            CloseScreen(_reusableScreenList(key))
            _reusableScreenList(key).Dispose()
            _reusableScreenList.Remove(key)
        End Sub

#End Region

#Region " Protected Methods "

        Protected Sub RefreshScreen()
            ' Asks the active screen's configuration to reload; nothing happens when there is no
            ' active tab.
            If ScreenDock.ActiveWindow IsNot Nothing Then
                Dim configuration As Configuration = DirectCast(ScreenDock.ActiveWindow, ScreenWindow).Configuration

                configuration.Refresh()
            End If
        End Sub

        Protected Sub ShowScreenSize()
            ' Fixed frame and tab sizes are subtracted to report the screen's usable size; a 1012
            ' by 736 window reports width 1000 and height 700.
            Dim TitleFramingHeight As Integer = 12
            Dim TabHeight As Integer = 36

            If ScreenDock.ActiveWindow IsNot Nothing Then
                Dim configuration As Configuration = DirectCast(ScreenDock.ActiveWindow, ScreenWindow).Configuration

                MessageBoxHelper.ShowOK("Screen Size for " & configuration.ScreenTitle & vbCrLf & vbCrLf &
                                        " Width = " & configuration.ScreenWindow.Size.Width - TitleFramingHeight & vbCrLf &
                                        "Height = " & configuration.ScreenWindow.Size.Height - TabHeight)
            End If
        End Sub

        Protected Sub MainForm_ForceExit()
            ' Close runs OnFormClosing, which may cancel; Environment.Exit then ends the process
            ' with code 0 either way.
            Close()

            Environment.Exit(0)
        End Sub

        ''' <summary>
        ''' pos is in the container's client coordinates. Returns the deepest visible control
        ''' containing the point, or Nothing; among overlapping siblings, the first in Controls
        ''' order wins.
        ''' </summary>
        Public Function FindControlAtPoint(ByVal container As Control, ByVal pos As Point) As Control
            For Each control As Control In container.Controls
                If control.Visible AndAlso control.Bounds.Contains(pos) Then
                    ' The point is converted to the child's coordinates: (50, 40) over a control
                    ' at Left 10, Top 20 becomes (40, 20). If no descendant contains it, the
                    ' control itself is the hit.
                    Dim child As Control = FindControlAtPoint(control, New Point(pos.X - control.Left, pos.Y - control.Top))

                    If child Is Nothing Then
                        Return control
                    Else
                        Return child
                    End If
                End If
            Next

            Return Nothing
        End Function

#End Region

#Region " Private Methods "

        Private Sub SetupTabStrips()
            ' Sets up the default document strip, plus the strip of the active window when that
            ' window floats in its own host.
            InitialiseTabStrip(_ScreenDock.GetDefaultDocumentTabStrip(False))

            If ScreenDock.ActiveWindow IsNot Nothing AndAlso ScreenDock.ActiveWindow.FloatingParent IsNot Nothing Then _
                InitialiseTabStrip(CType(ScreenDock.ActiveWindow.TabStrip, DocumentTabStrip))
        End Sub

        Private Sub InitialiseTabStrip(ByVal tabStrip As DocumentTabStrip)
            ' Scroll buttons double as the marker that a strip is already set up, so repeated
            ' calls leave it unchanged.
            If tabStrip Is Nothing OrElse tabStrip.TabStripElement.StripButtons = StripViewButtons.Scroll Then Exit Sub

            tabStrip.TabStripElement.StripButtons = StripViewButtons.Scroll
            tabStrip.TabStripElement.BackColor = ColorTranslator.FromHtml("#e1e4e8")

            tabStrip.TabStripElement.ItemContainer.Padding = New Padding(0, 0, 0, 0)
            tabStrip.TabStripElement.ItemContainer.Margin = New Padding(0, 0, 5, 0)

            tabStrip.TabStripElement.ItemContainer.ButtonsPanel.ScrollLeftButton.ToolTipText = "Scroll Tabs Left"
            tabStrip.TabStripElement.ItemContainer.ButtonsPanel.ScrollRightButton.ToolTipText = "Scroll Tabs Right"

            tabStrip.TabStripElement.ContentArea.Padding = New Padding(0)

            tabStrip.TabStripElement.DoubleClickEnabled = False
        End Sub

        Private Sub RemoveReusableScreen()
            ' Least recently opened eviction. Entries are sorted by LastOpened, oldest first, and
            ' the first one with no open tab and not on the dialog stack is removed.
            If _reusableScreenList.Count >= REUSABLE_SCREEN_LIST_LIMIT Then
                Dim openWindowKey As String = Nothing
                Dim sortedReusableScreenList As IDictionary(Of String, Configuration) = _reusableScreenList.OrderBy(Function(x) x.Value.LastOpened).ToDictionary(Function(x) x.Key, Function(x) x.Value)

                ' Look for the oldest screen that is not open
                For Each keyPair As KeyValuePair(Of String, Configuration) In sortedReusableScreenList

                    ' There is no need to check if there is a screen open which cannot be closed due to being in Modal mode as
                    ' a screen cannot be opened if a screen is already in Modal mode
                    If Not IsScreenOpen(keyPair.Key) AndAlso Not _openDialogs.Contains(keyPair.Value.DialogForm) Then
                        openWindowKey = keyPair.Key
                        Exit For
                    End If
                Next

                ' If there are no screens not open - close the first screen (which should be the oldest screen), and remove it
                If openWindowKey Is Nothing Then
                    ' When every cached entry is in use, the oldest one is closed anyway (tab
                    ' hidden or dialog cancelled) and then removed.
                    openWindowKey = sortedReusableScreenList.First.Key

                    CloseScreen(_reusableScreenList(openWindowKey))
                End If

                ' With 30 entries this leaves 29, and the caller's add brings the cache back to
                ' 30.
                _reusableScreenList(openWindowKey).Dispose()
                _reusableScreenList.Remove(openWindowKey)
            End If
        End Sub

        Protected Sub RemoveAllReusableScreens()
            ' The keys are copied first because removing entries while enumerating the dictionary
            ' itself would throw.
            Dim keyList As List(Of String) = _reusableScreenList.Keys.ToList

            For Each key As String In keyList
                CloseScreen(_reusableScreenList(key))
                _reusableScreenList(key).Dispose()
                _reusableScreenList.Remove(key)
            Next
        End Sub

        Public Sub CollapseLeftMenu()
            ' Both menu methods do nothing when auto-collapse is off or when the menu is already
            ' in the target state.
            If Not WFSV.IsAutoCollapseLeftMenu Then Exit Sub
            If Not MenuExpandedPanel.Visible Then Exit Sub

            SuspendDrawing()
            MenuExpandedPanel.Hide()
            LeftPanel.SizeInfo.AbsoluteSize = New Size(COLLAPSED_MENU_PANEL_WIDTH, MIN_HEIGHT)
            MenuCollapsedPanel.Show()
            ResumeDrawing()
        End Sub

        Public Sub ExpandLeftMenu()
            If Not WFSV.IsAutoCollapseLeftMenu Then Exit Sub
            If Not MenuCollapsedPanel.Visible Then Exit Sub

            SuspendDrawing()
            MenuCollapsedPanel.Hide()
            LeftPanel.SizeInfo.AbsoluteSize = New Size(EXPANDED_MENU_PANEL_WIDTH, MIN_HEIGHT)
            MenuExpandedPanel.Show()
            ResumeDrawing()
        End Sub

        ''' <summary>
        ''' Suspends layout of the active screen and the main containers; ResumeDrawing undoes it.
        ''' The active tab must have a cached configuration.
        ''' </summary>
        Private Sub SuspendDrawing()
            If ScreenDock.ActiveWindow IsNot Nothing Then
                Dim configuration As Configuration = _reusableScreenList(_ScreenDock.ActiveWindow.Name)

                configuration.ScreenWindow.SuspendLayout()
                configuration.ScreenWindow.DockTabStrip.SuspendLayout()
                configuration.ScreenWindow.ScreenPanel.SuspendLayout()
            End If
            MainSplitContainer.SuspendLayout
            LeftPanel.SuspendLayout
            RightPanel.SuspendLayout
            MainStatusStrip.SuspendLayout
            _ScreenDock.SuspendLayout
            SuspendLayout
        End Sub

        Private Sub ResumeDrawing()
            Dim configuration As Configuration = Nothing

            If ScreenDock.ActiveWindow IsNot Nothing Then
                configuration = _reusableScreenList(_ScreenDock.ActiveWindow.Name)

                ' Drawing is suspended before the layouts resume so the layout pass paints no
                ' intermediate states; drawing resumes last, which gives a single repaint.
                configuration.ScreenWindow.SuspendDrawing()
                configuration.ScreenWindow.DockTabStrip.SuspendDrawing()
            End If
            MainSplitContainer.SuspendDrawing
            LeftPanel.SuspendDrawing
            RightPanel.SuspendDrawing
            MainStatusStrip.SuspendDrawing
            _ScreenDock.SuspendDrawing

            MainSplitContainer.ResumeLayout()
            LeftPanel.ResumeLayout()
            RightPanel.ResumeLayout()
            MainStatusStrip.ResumeLayout()
            _ScreenDock.ResumeLayout()

            ResumeLayout()

            If configuration IsNot Nothing Then
                configuration.ScreenWindow.ResumeLayout()
                configuration.ScreenWindow.DockTabStrip.ResumeLayout()
                configuration.ScreenWindow.ScreenPanel.ResumeLayout()
            End If

            ' This is to force a redraw to avoid UI painting
            If configuration IsNot Nothing Then
                configuration.ScreenWindow.ResumeDrawing()
                configuration.ScreenWindow.DockTabStrip.ResumeDrawing()
                configuration.ScreenWindow.ScreenPanel.ResumeDrawing()
            End If

            MainSplitContainer.ResumeDrawing
            LeftPanel.ResumeDrawing
            LogoPanel.ResumeDrawing
            RightPanel.ResumeDrawing
            MainStatusStrip.ResumeDrawing
            _ScreenDock.ResumeDrawing
        End Sub

        Private Function GetCollapsedMenuPanel() As Layout.Panels.Panel
            ' Component creation for the menu in 3 step fashion
            Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute}}
            sections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(4, 4, 4, 0)})

            With sections(0).ViewColumns(0)
                .AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 30, .ViewCells = New List(Of ViewCell) _
                                                  From {New ViewCell With {.Control = MenuExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
            End With

            With sections(0).ViewColumns(0)
                .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) _
                                                  From {New ViewCell With {.Control = MenuCollapsedLabel, .Padding = New Padding(4, 0, 0, 0)}}})
            End With

            Return New Layout.Panels.Panel(sections, 100)
        End Function

#End Region

    End Class

End Namespace
