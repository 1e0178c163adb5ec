Imports RalnoRo.WinForms.Layout.Screens
Imports Telerik.WinControls.UI.Docking

Namespace Layout.Tabs

    ''' <summary>
    ''' The tabs of a screen: a dock (TabDock) holding one TabWindow per tab, in the order the tabs
    ''' were given. TabChanged is raised when another tab is selected.
    ''' </summary>
    Public Class TabStrip

        Private ReadOnly _tabs As List(Of Tab)
        Private ReadOnly _defaultTabName As String
        Private _isSelecting As Boolean
        Private _isLoadPending As Boolean

        Public Event TabChanged(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub New(tabs As List(Of Tab), defaultTabName As String)
            _tabs = tabs
            _defaultTabName = defaultTabName
            TabDock = New ScreenDock
            For Each t In _tabs
                t.Strip = Me
            Next
            AddHandler TabDock.ActiveWindowChanged, Sub(s, e)
                                                         If Not _isSelecting AndAlso Not Settings.WFSV.IsSuppressEvents Then RaiseEvent TabChanged(Me, EventArgs.Empty)
                                                     End Sub
        End Sub

        Public ReadOnly Property TabDock As ScreenDock

        Public ReadOnly Property Tabs As List(Of Tab)
            Get
                Return _tabs
            End Get
        End Property

        ''' <summary>The name of the tab shown; the screens compare it with their tab names.</summary>
        Public ReadOnly Property SelectedTab As String
            Get
                Dim window = TryCast(TabDock.ActiveWindow, TabWindow)
                Return window?.Tab?.Name
            End Get
        End Property

        Public ReadOnly Property MainTab As Tab
            Get
                Return _tabs.FirstOrDefault(Function(t) t.Name = _defaultTabName)
            End Get
        End Property

        Private Function FindTab(name As String) As Tab
            Return _tabs.FirstOrDefault(Function(t) t.Name = name)
        End Function

        ''' <summary>Puts the panel in the named tab's window and shows the window in the dock.</summary>
        Public Sub AddTabToTabDock(tabName As String, panel As Control)
            Dim t = FindTab(tabName)
            If t Is Nothing Then Throw New ArgumentException($"The tab '{tabName}' is not one of this strip's tabs.", NameOf(tabName))
            If t.Window Is Nothing Then
                t.Window = New TabWindow(t.Name, If(t.Caption, t.Name)) With {.Tab = t}
            End If
            t.Window.Controls.Clear()
            panel.Dock = DockStyle.Fill
            t.Window.Controls.Add(panel)
            If t.IsVisible Then ShowTab(t, False)
        End Sub

        ''' <summary>Shows a tab's window again. A tab shown where no tab was (all were hidden) is the tab now
        ''' selected: unless told not to (a new strip), it is loaded as SelectTab loads one.</summary>
        Friend Sub ShowTab(t As Tab, Optional isLoad As Boolean = True)
            If t.Window Is Nothing OrElse TabDock.DockWindows(t.Window.Name) IsNot Nothing Then Exit Sub
            ' The window goes back in the tabs' order among the windows shown.
            Dim selected = TabDock.ActiveWindow
            Dim later = _tabs.Skip(_tabs.IndexOf(t) + 1).Where(Function(x) x.Window IsNot Nothing AndAlso TabDock.DockWindows(x.Window.Name) IsNot Nothing).ToList()
            ' Showing a tab is not the user changing tabs: no TabChanged while the windows are taken out and added.
            _isSelecting = True
            Try
                For Each x In later
                    x.Window.Hide()
                Next
                TabDock.AddDocument(t.Window)
                For Each x In later
                    TabDock.AddDocument(x.Window)
                Next
                If selected IsNot Nothing Then TabDock.ActivateWindow(selected)
            Finally
                _isSelecting = False
            End Try
            If isLoad AndAlso selected Is Nothing AndAlso TabDock.ActiveWindow Is t.Window Then _isLoadPending = True
        End Sub

        Friend Sub HideTab(t As Tab)
            If t.Window Is Nothing Then Exit Sub
            t.Window.Hide()
        End Sub

        Public Sub SetCaption(tabName As String, caption As String)
            Dim t = FindTab(tabName)
            If t Is Nothing Then Exit Sub
            t.Caption = caption
            If t.Window IsNot Nothing Then t.Window.Text = caption
        End Sub

        ''' <summary>Selects the default tab, or the first tab shown when it is hidden; its TabChanged loads the tab
        ''' now shown, at once or, told not to, at ResumeDrawing (selecting the tab already shown raises nothing).</summary>
        Public Sub SelectDefaultTab(Optional isRaiseTabChanged As Boolean = True)
            Dim t = FindTab(_defaultTabName)
            If t Is Nothing OrElse Not t.IsVisible OrElse t.Window Is Nothing Then t = _tabs.FirstOrDefault(Function(x) x.IsVisible AndAlso x.Window IsNot Nothing)
            If t Is Nothing Then Exit Sub
            SelectTab(t, isRaiseTabChanged)
        End Sub

        Public Sub SelectTab(tabName As String)
            Dim t = FindTab(tabName)
            If t IsNot Nothing Then SelectTab(t, True)
        End Sub

        Public Sub SelectTab(t As Tab, Optional isRaiseTabChanged As Boolean = True)
            If t?.Window Is Nothing Then Exit Sub
            ' Selecting the tab already shown changes nothing, so it raises no TabChanged.
            Dim isChanged = TabDock.ActiveWindow IsNot t.Window
            If Not isChanged Then isRaiseTabChanged = False
            _isSelecting = True
            Try
                TabDock.ActivateWindow(t.Window)
            Finally
                _isSelecting = False
            End Try
            ' A hidden tab can't be shown: nothing changed, so nothing is raised (a screen re-selecting it would loop).
            If isRaiseTabChanged AndAlso TabDock.ActiveWindow Is t.Window AndAlso Not Settings.WFSV.IsSuppressEvents Then RaiseEvent TabChanged(Me, EventArgs.Empty)
            ' Told not to (the screen is refreshing), the tab now shown is loaded when the refresh ends (ResumeDrawing).
            If isChanged AndAlso Not isRaiseTabChanged AndAlso TabDock.ActiveWindow Is t.Window Then _isLoadPending = True
        End Sub

        Private Sub SelectByOffset(offset As Integer)
            Dim shown = TabDock.DockWindows.ToList()
            If shown.Count < 2 Then Exit Sub
            Dim index = shown.IndexOf(TabDock.ActiveWindow)
            Dim nextWindow = TryCast(shown((index + offset + shown.Count) Mod shown.Count), TabWindow)
            If nextWindow IsNot Nothing Then SelectTab(nextWindow.Tab)
        End Sub

        Public Sub SelectNext()
            SelectByOffset(1)
        End Sub

        Public Sub SelectPrevious()
            SelectByOffset(-1)
        End Sub

        ''' <summary>Ctrl+Tab and Ctrl+Shift+Tab (the configured keys) move between this strip's tabs.</summary>
        Public Sub UseCustomKeyHandlers(configuration As Base.Configuration)
            TabDock.CommandManager.RegisterCommand(New TabStripBehaviourNext(Me))
            TabDock.CommandManager.RegisterCommand(New TabStripBehaviourPrevious(Me))
        End Sub

        Public Sub ShowTabNav()
            TabDock.Visible = True
        End Sub

        Public Sub SuspendDrawing()
            TabDock.SuspendLayout()
        End Sub

        Public Sub ResumeDrawing()
            TabDock.ResumeLayout()
            TabDock.Refresh()
            Dim isLoad = _isLoadPending
            _isLoadPending = False
            If isLoad AndAlso Not Settings.WFSV.IsSuppressEvents Then RaiseEvent TabChanged(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
