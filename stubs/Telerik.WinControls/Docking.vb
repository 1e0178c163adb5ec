' Stand-in for Telerik WinControls docking (not to be had here): a dock that hosts windows as tabs
' of one document tab strip, with the tab context menu (close, close all, close all but this) and
' dock commands, built on System.Windows.Forms.TabControl.
Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

Namespace Telerik.WinControls.UI.Docking

    ''' <summary>
    ''' Telerik's RadDock can dock, float, auto-hide and split windows into several tab groups. This
    ''' stub instead keeps every window as a page of one TabControl and never moves a window to
    ''' another state; DockState and the split and strip-button settings are only stored. Close,
    ''' Hide and Select on a window go back through its DockManager, which AddDocument sets and
    ''' removal clears, so a window that is not in a dock ignores Close and Select.
    ''' </summary>
    Public Enum SplitPanelSizeMode
        [Auto]
        Absolute
        Relative
        Fill
    End Enum

    Public Enum DockState
        Docked
        TabbedDocument
        Hidden
        AutoHide
        Floating
    End Enum

    Public Enum DocumentStripButtons
        None = 0
        Close = 1
        ActiveWindowList = 2
        All = 3
    End Enum

    Public Enum ContextMenuType
        DockWindow
        ActiveWindowList
    End Enum

    Public Class DockStateChangingEventArgs
        Inherits CancelEventArgs

        Public Sub New(window As DockWindow, newDockState As DockState)
            Me.DockWindow = window
            Me.NewDockState = newDockState
        End Sub

        Public ReadOnly Property DockWindow As DockWindow
        Public ReadOnly Property NewDockState As DockState
    End Class

    Public Class DockWindowCancelEventArgs
        Inherits CancelEventArgs

        Public Sub New(window As DockWindow)
            Me.DockWindow = window
        End Sub

        Public ReadOnly Property DockWindow As DockWindow
    End Class

    Public Class DockWindowEventArgs
        Inherits EventArgs

        Public Sub New(window As DockWindow)
            Me.DockWindow = window
        End Sub

        Public ReadOnly Property DockWindow As DockWindow
    End Class

    Public Class ContextMenuDisplayingEventArgs
        Inherits CancelEventArgs

        Public Sub New(window As DockWindow, menuItems As List(Of RadMenuItemBase))
            DockWindow = window
            Me.MenuItems = menuItems
        End Sub

        Public ReadOnly Property DockWindow As DockWindow
        Public ReadOnly Property MenuItems As List(Of RadMenuItemBase)
        ''' <summary>
        ''' MenuType is always DockWindow because the stub only raises the menu of a tab. Telerik
        ''' also raises this event with ActiveWindowList for the menu of the window-list button.
        ''' </summary>
        Public ReadOnly Property MenuType As ContextMenuType = ContextMenuType.DockWindow
    End Class

    Public Class ContextMenuItemClickEventArgs
        Inherits EventArgs

        Public Sub New(window As DockWindow, item As RadMenuItemBase)
            DockWindow = window
            Me.Item = item
        End Sub

        Public ReadOnly Property DockWindow As DockWindow
        Public ReadOnly Property Item As RadMenuItemBase
        Public Property Handled As Boolean
    End Class

    Public Class ContextMenuService
        Public Event ContextMenuDisplaying As EventHandler(Of ContextMenuDisplayingEventArgs)
        Public Event ContextMenuItemClicked As EventHandler(Of ContextMenuItemClickEventArgs)

        Friend Sub OnDisplaying(e As ContextMenuDisplayingEventArgs)
            RaiseEvent ContextMenuDisplaying(Me, e)
        End Sub

        Friend Sub OnItemClicked(e As ContextMenuItemClickEventArgs)
            RaiseEvent ContextMenuItemClicked(Me, e)
        End Sub
    End Class

    ''' <summary>A dock command: shortcuts that run it while CanExecute allows.</summary>
    Public MustInherit Class RadDockCommand
        Public Property Name As String
        Public ReadOnly Property Shortcuts As New RadShortcutCollection(Me)

        Public Overridable Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overridable Function Execute(ParamArray settings As Object()) As Object
            Return Nothing
        End Function
    End Class

    Public Class RadDockCommandManager
        Private ReadOnly _dock As RadDock

        Public Sub New(dock As RadDock)
            _dock = dock
        End Sub

        Public ReadOnly Property Commands As New List(Of RadDockCommand)

        Public Sub RegisterCommand(command As RadDockCommand)
            Commands.RemoveAll(Function(c) c.Name = command.Name)
            Commands.Add(command)
        End Sub

        Public Sub UnregisterCommand(command As RadDockCommand)
            Commands.Remove(command)
        End Sub

        Public Function ExecuteCommand(name As String) As Object
            Dim dockCommand = Commands.FirstOrDefault(Function(c) c.Name = name)
            If dockCommand Is Nothing OrElse Not dockCommand.CanExecute(_dock) Then Return Nothing
            Return dockCommand.Execute(_dock)
        End Function

        ''' <summary>Runs the first command whose shortcut is the key data.</summary>
        Friend Function ProcessKey(keyData As Keys) As Boolean
            For Each dockCommand In Commands
                If dockCommand.Shortcuts.Any(Function(s) s.IsMatch(keyData)) AndAlso dockCommand.CanExecute(_dock) Then
                    dockCommand.Execute(_dock)
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    Public Class TabStripItemElement
        Inherits RadElement

        Private ReadOnly _window As DockWindow

        Public Sub New(window As DockWindow)
            _window = window
        End Sub

        ' A disabled tab item cannot be selected.
        Protected Overrides Sub OnEnabledChanged()
            _window.Page?.Invalidate()
        End Sub
    End Class

    ''' <summary>A window that the dock shows as a tab.</summary>
    Public Class DockWindow
        Inherits System.Windows.Forms.Panel

        Friend Page As TabPage
        Friend DockManager As RadDock

        Public Sub New()
            TabStripItem = New TabStripItemElement(Me)
            Dock = DockStyle.Fill
        End Sub

        Public ReadOnly Property TabStripItem As TabStripItemElement
        Public Property DocumentButtons As DocumentStripButtons = DocumentStripButtons.All
        ''' <summary>
        ''' Setting DockState only stores the value in this stub. In Telerik it moves the window to
        ''' that state, such as floating, hidden or auto-hidden.
        ''' </summary>
        Public Property DockState As DockState = DockState.TabbedDocument

        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                If Page IsNot Nothing Then Page.Text = TabCaption(value)
            End Set
        End Property

        ''' <summary>A title is no mnemonic: its '&amp;' shows as itself on the tab (the TabControl
        ''' takes a single '&amp;' as an access key's underline).</summary>
        Friend Shared Function TabCaption(text As String) As String
            Return text?.Replace("&", "&&")
        End Function

        ''' <summary>Never floats in the stand-in, so there is no floating window.</summary>
        Public ReadOnly Property FloatingParent As FloatingWindow
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property DockTabStrip As DocumentTabStrip
            Get
                Return If(DockManager Is Nothing, Nothing, DockManager.MainDocumentStrip)
            End Get
        End Property

        Public ReadOnly Property TabStrip As DocumentTabStrip
            Get
                Return DockTabStrip
            End Get
        End Property

        ''' <summary>Hiding a window takes its tab out of the dock.</summary>
        Public Shadows Sub Hide()
            ' In Telerik a hidden window stays in DockWindows with DockState Hidden and can be
            ' shown again. Here the window leaves the collection and loses its DockManager, so a
            ' later Select or Close does nothing.
            If DockManager IsNot Nothing Then DockManager.RemoveWindow(Me) Else MyBase.Hide()
        End Sub

        Public Shadows Sub [Select]()
            If DockManager IsNot Nothing Then DockManager.ActivateWindow(Me)
        End Sub

        Public Sub Close()
            If DockManager IsNot Nothing Then DockManager.CloseWindow(Me)
        End Sub
    End Class

    Public Class DocumentWindow
        Inherits DockWindow

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub
    End Class

    Public Class ToolWindow
        Inherits DockWindow
    End Class

    Public Class FloatingWindow
        Inherits Form

        Public Property SnapToScreen As Boolean
    End Class

    Public Class StripViewButtonElement
        Inherits RadElement
    End Class

    Public Class StripViewButtonsPanel
        Inherits RadElement

        Public ReadOnly Property ScrollLeftButton As New StripViewButtonElement
        Public ReadOnly Property ScrollRightButton As New StripViewButtonElement
    End Class

    Public Class StripViewItemContainer
        Inherits RadElement

        Public ReadOnly Property ButtonsPanel As New StripViewButtonsPanel
    End Class

    Public Enum StripViewButtons
        None = 0
        Scroll = 1
        Close = 2
        ItemList = 4
        [Auto] = 8
        All = 15
    End Enum

    Public Class TabStripElement
        Inherits RadElement

        Public ReadOnly Property ItemContainer As New StripViewItemContainer
        Public ReadOnly Property ContentArea As New RadElement
        Public Property StripButtons As StripViewButtons = StripViewButtons.Auto
    End Class

    Public Class DockTabStrip
        Inherits RadControl

        Public Sub New()
            TabStripElement = New TabStripElement With {.HostControl = Nothing}
        End Sub

        Public ReadOnly Property TabStripElement As TabStripElement
    End Class

    ''' <summary>The tab strip of the dock's documents: a TabControl, one page per window.</summary>
    Public Class DocumentTabStrip
        Inherits DockTabStrip

        Friend ReadOnly Tabs As New TabControl With {.Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(Tabs)
        End Sub
    End Class

    Public Class RadDockElement
        Inherits RootRadElement
    End Class

    ''' <summary>
    ''' Hosts windows as tabs. Closing a tab (context menu, middle click or Ctrl+F4 from the
    ''' owner) raises DockWindowClosing first, which may cancel it.
    ''' </summary>
    Public Class RadDock
        Inherits RadControl

        Friend ReadOnly MainDocumentStrip As New DocumentTabStrip
        Private ReadOnly _windows As New List(Of DockWindow)
        Private ReadOnly _contextMenuService As New ContextMenuService
        Private _isActivating As Boolean

        Public Event DockStateChanging As EventHandler(Of DockStateChangingEventArgs)
        Public Event DockStateChanged As EventHandler(Of DockWindowEventArgs)
        Public Event DockWindowClosing As EventHandler(Of DockWindowCancelEventArgs)
        Public Event DockWindowClosed As EventHandler(Of DockWindowEventArgs)
        Public Event ActiveWindowChanged As EventHandler(Of DockWindowEventArgs)

        Public Sub New()
            CommandManager = New RadDockCommandManager(Me)
            MainDocumentStrip.Dock = DockStyle.Fill
            Controls.Add(MainDocumentStrip)
            AddHandler MainDocumentStrip.Tabs.Selecting, AddressOf Tabs_Selecting
            AddHandler MainDocumentStrip.Tabs.SelectedIndexChanged, Sub(s, e)
                                                                          If Not _isActivating Then RaiseEvent ActiveWindowChanged(Me, New DockWindowEventArgs(ActiveWindow))
                                                                      End Sub
            AddHandler MainDocumentStrip.Tabs.MouseUp, AddressOf Tabs_MouseUp
        End Sub

        Public ReadOnly Property CommandManager As RadDockCommandManager

        ''' <summary>The windows in the dock, by index or by Name.</summary>
        Public ReadOnly Property DockWindows As DockWindowCollection
            Get
                Return New DockWindowCollection(_windows)
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As DockWindow
            Get
                Dim page = MainDocumentStrip.Tabs.SelectedTab
                If page Is Nothing Then Return Nothing
                Return _windows.FirstOrDefault(Function(w) w.Page Is page)
            End Get
        End Property

        Public Function GetService(Of T As Class)() As T
            ' Only ContextMenuService is offered. Telerik's RadDock also gives other services,
            ' such as DragDropService and RedockService, which come back as Nothing here.
            If GetType(T) Is GetType(ContextMenuService) Then Return TryCast(_contextMenuService, T)
            Return Nothing
        End Function

        Public Function GetDefaultDocumentTabStrip(createNew As Boolean) As DocumentTabStrip
            ' createNew is ignored because the single strip always exists. In Telerik no default
            ' strip may be found, and createNew asks for one to be made.
            Return MainDocumentStrip
        End Function

        Public Sub AddDocument(window As DockWindow)
            If _windows.Contains(window) Then Exit Sub
            Dim page As New TabPage(DockWindow.TabCaption(window.Text)) With {.Padding = Padding.Empty}
            window.Page = page
            window.DockManager = Me
            window.Dock = DockStyle.Fill
            page.Controls.Add(window)
            window.Visible = True
            _windows.Add(window)
            MainDocumentStrip.Tabs.TabPages.Add(page)
        End Sub

        Public Sub ActivateWindow(window As DockWindow)
            If window Is Nothing OrElse window.Page Is Nothing Then Exit Sub
            _isActivating = True
            Try
                MainDocumentStrip.Tabs.SelectedTab = window.Page
                ' Mono's tab control leaves a page hidden when it was selected in place of a removed one.
                window.Page.Show()
            Finally
                _isActivating = False
            End Try
            RaiseEvent ActiveWindowChanged(Me, New DockWindowEventArgs(window))
        End Sub

        ''' <summary>Closes a window unless DockWindowClosing cancels it.</summary>
        Public Function CloseWindow(window As DockWindow) As Boolean
            Dim e As New DockWindowCancelEventArgs(window)
            RaiseEvent DockWindowClosing(Me, e)
            If e.Cancel Then Return False
            ' The window is only taken out of the dock, not disposed; its page is disposed but the
            ' window itself is not. Telerik by default disposes a closed document window, since
            ' its CloseAction is CloseAndDispose.
            RemoveWindow(window)
            RaiseEvent DockWindowClosed(Me, New DockWindowEventArgs(window))
            Return True
        End Function

        Public Sub CloseAllWindows()
            For Each window In _windows.ToList()
                CloseWindow(window)
            Next
        End Sub

        ''' <summary>Takes a window's tab out. Another window's tab taken out leaves the active window as it is and raises
        ''' nothing; the active window's makes the tab now selected the active one, shown, and raises ActiveWindowChanged.</summary>
        Friend Sub RemoveWindow(window As DockWindow)
            If Not _windows.Contains(window) Then Exit Sub
            Dim active = ActiveWindow
            _windows.Remove(window)
            If window.Page IsNot Nothing Then
                window.Page.Controls.Remove(window)
                ' Mono's tab control raises a selection change when a page before the selected one goes, the same page
                ' staying selected; none when the selected page goes, though the next page takes its place. That change
                ' also takes the focus (Control.Focus, skipped while Mono's is_focusing is set), which left a grid being
                ' edited on the active window (its screen then dropping the half-entered new row): the focus stays.
                Dim isFocusing = GetType(Control).GetField("is_focusing", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                _isActivating = True
                isFocusing?.SetValue(MainDocumentStrip.Tabs, True)
                Try
                    MainDocumentStrip.Tabs.TabPages.Remove(window.Page)
                Finally
                    _isActivating = False
                    isFocusing?.SetValue(MainDocumentStrip.Tabs, False)
                End Try
                window.Page.Dispose()
            End If
            window.Page = Nothing
            window.DockManager = Nothing
            If active IsNot window Then Exit Sub
            ' As in ActivateWindow, the page selected in place of the removed one is shown.
            Dim shown = ActiveWindow
            shown?.Page.Show()
            RaiseEvent ActiveWindowChanged(Me, New DockWindowEventArgs(shown))
        End Sub

        Private Sub Tabs_Selecting(sender As Object, e As TabControlCancelEventArgs)
            Dim window = _windows.FirstOrDefault(Function(w) w.Page Is e.TabPage)
            If window IsNot Nothing AndAlso Not window.TabStripItem.Enabled Then e.Cancel = True
        End Sub

        Private Function WindowAt(location As Point) As DockWindow
            For i = 0 To MainDocumentStrip.Tabs.TabCount - 1
                If MainDocumentStrip.Tabs.GetTabRect(i).Contains(location) Then
                    Dim page = MainDocumentStrip.Tabs.TabPages(i)
                    Return _windows.FirstOrDefault(Function(w) w.Page Is page)
                End If
            Next
            Return Nothing
        End Function

        Private Sub Tabs_MouseUp(sender As Object, e As MouseEventArgs)
            Dim window = WindowAt(e.Location)
            If window Is Nothing Then Exit Sub
            If e.Button = MouseButtons.Middle Then
                CloseWindow(window)
            ElseIf e.Button = MouseButtons.Right Then
                ShowContextMenu(window, e.Location)
            End If
        End Sub

        Private Sub ShowContextMenu(window As DockWindow, location As Point)
            Dim items As New List(Of RadMenuItemBase) From {
                New RadMenuItem With {.Name = "CloseWindow", .Text = "Close"},
                New RadMenuItem With {.Name = "CloseAllButThis", .Text = "Close All But This"},
                New RadMenuItem With {.Name = "CloseAll", .Text = "Close All"},
                New RadMenuSeparatorItem With {.Name = "Separator"},
                New RadMenuItem With {.Name = "NewHTabGroup", .Text = "New Horizontal Tab Group"},
                New RadMenuItem With {.Name = "NewVTabGroup", .Text = "New Vertical Tab Group"}}
            Dim displaying As New ContextMenuDisplayingEventArgs(window, items)
            _contextMenuService.OnDisplaying(displaying)
            If displaying.Cancel Then Exit Sub
            Dim menu As New ContextMenuStrip
            For Each item In items
                If item.Visibility <> ElementVisibility.Visible Then Continue For
                If TypeOf item Is RadMenuSeparatorItem Then
                    menu.Items.Add(New ToolStripSeparator)
                    Continue For
                End If
                Dim entry As New ToolStripMenuItem(item.Text) With {.Enabled = item.Enabled}
                Dim clicked = item
                AddHandler entry.Click, Sub()
                                            Dim args As New ContextMenuItemClickEventArgs(window, clicked)
                                            _contextMenuService.OnItemClicked(args)
                                            ' Only Close acts when no handler marks the click
                                            ' Handled. Close All, Close All But This and the two
                                            ' tab-group items do nothing here, unlike Telerik,
                                            ' where each one runs its own action.
                                            If Not args.Handled AndAlso clicked.Name = "CloseWindow" Then CloseWindow(window)
                                        End Sub
                menu.Items.Add(entry)
            Next
            menu.Show(MainDocumentStrip.Tabs, location)
        End Sub

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            If CommandManager.ProcessKey(keyData) Then Return True
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        ''' <summary>Raised for a dock state change; the stand-in keeps every window tabbed.</summary>
        Protected Overridable Function OnDockStateChanging(window As DockWindow, newState As DockState) As Boolean
            Dim e As New DockStateChangingEventArgs(window, newState)
            RaiseEvent DockStateChanging(Me, e)
            Return Not e.Cancel
        End Function
    End Class

    Public Class DockWindowCollection
        Implements IEnumerable(Of DockWindow)

        Private ReadOnly _windows As List(Of DockWindow)

        Public Sub New(windows As List(Of DockWindow))
            _windows = windows
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _windows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As DockWindow
            Get
                Return _windows(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As DockWindow
            Get
                Return _windows.FirstOrDefault(Function(w) w.Name = name)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of DockWindow) Implements IEnumerable(Of DockWindow).GetEnumerator
            Return _windows.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
