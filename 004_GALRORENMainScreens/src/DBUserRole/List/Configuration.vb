' Runs a list screen for user roles. Configuration checks the user's permission, builds its
' collaborators once, and drives the refresh cycle: it rebuilds the filters, decides whether the
' content panel shows, and loads the grid tab. Controller subscribes BusinessLogic handlers to the
' grid and filter-panel controls, so Fields and BusinessLogic must exist before it is built.
' Initialise runs before ShowScreen, and ShowScreen clears the grid, calls Refresh, then sets
' IsInitialised. Failures in either step go through SetAbortAndClose and end in
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main
Namespace DBUserRole.List
#Region "Code"

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Defaults to True, so once the filters are valid the content panel shows unless a handler
    ''' sets this to False.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Holds the result of the last PostInitialise call, which Refresh reads for a message and a
    ''' validation flag.
    ''' </summary>
    Friend Property CustomMethodResult As ICustomMethodResult

#Region "Properties"

    ''' <summary>
    ''' Looks up the content panel by id on every access rather than keeping a reference.
    ''' </summary>
    Friend ReadOnly Property Screen
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    Friend ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get

            ' Compares the focused control in the content panel by name, so only a control named
            ' exactly "CancelButton" counts.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

    Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        SpawnParameters = CType(parameters, SpawnParameters)
        ' Resetting this makes the next Refresh take its first-load branches again: filter
        ' rebuild, spawn filter handling and PostInitialise.
        IsInitialised = False
        ClearAbortAndClose()
        ScreenName = "DBUserRole.List"
        ScreenTitle = "User Roles"

        ' Runs before any collaborator is built, so on AccessDenied the method returns with
        ' Fields, BusinessLogic and the rest left as they were.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("User Roles", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "User Roles"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try

            ' Each collaborator is created only when missing, so a repeated Initialise reuses them
            ' and Controller does not subscribe its handlers twice. Controller comes after Fields
            ' and BusinessLogic because its constructor reads both.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If

            If _customMethods Is Nothing Then
                _customMethods = New CustomMethods(Me)
            End If

            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If

            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If

            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If

            If _view Is Nothing Then
                _view = New View(Me)
            End If

            ' Custom methods are set up before the default tab is chosen and before the view
            ' initialises.
            _customMethods.Initialise()
            Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DBUserRole\DBUserRole.List\Configuration.vb", "Initialise")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DBUserRole\DBUserRole.List\Configuration.vb", "Initialise")
        Finally
            ' Runs after either catch has set the abort state, and also on the early-free success
            ' path, where it does nothing.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()
        ' Events are suppressed only while the cached grid item and the grid contents are cleared,
        ' then re-enabled before Refresh.
        WFSV.IsSuppressEvents = True
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False
        Refresh()
        ' Set after Refresh, so that first Refresh still sees the screen as uninitialised.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

        Try

            Fields.Tabs.SuspendDrawing()

            'Create Filter Control Collection
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                ' Filters are rebuilt on the first load, when the binder is dirty, or when the
                ' filter panel data no longer validates against Fields.
                _dataBinder.RefreshMainFilters()
            End If

            'Validate filters and reset content panel
            If Not _dataBinder.Filters_IsValid() Then
                ' Invalid filters hide the content and fall back to the default tab without
                ' loading data.
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                ' On the first load, a visible filter value passed by the calling screen forces
                ' the content to show. For example, a caller that presets a filter gets the grid
                ' loaded without the user pressing Filter.
                If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    IsFilterButtonClicked = True
                End If
                IsContentShowing = IsFilterButtonClicked
            End If
            SetContentPanelVisibility(IsContentShowing)

            'Run Post Initialise code using values passed in by the calling screen
            If Not IsInitialised Then
                'Run Screen Custom Method
                CustomMethodResult = _customMethods.PostInitialise()
                ' A validation message is shown and the screen closes. Any other message becomes a
                ' ScreenDataException, which the catch below turns into an abort.
                If CustomMethodResult.HasMessage Then
                    If CustomMethodResult.IsValidation Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                        ValidateAndClose()
                        Exit Sub
                    Else
                        Throw New ScreenDataException(CustomMethodResult)
                    End If
                End If
            End If

            'Load the active tab
            Dim gridtab As String = Fields.Tabs.SelectedTab
            ' Only the "Grid" tab has loading logic; any other selected tab skips straight to
            ' focusing the initial control.
            Select Case gridtab

                Case "Grid"
                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
                    ' The grid refresh can set the abort flag, in which case the permission
                    ' refresh is skipped and the Finally block reports the error.
                    If IsAbortAndClose Then Exit Sub
                    _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Programmatic, Nothing)

            End Select

            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DBUserRole\DBUserRole.List\Configuration.vb", "Refresh")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DBUserRole\DBUserRole.List\Configuration.vb", "Refresh")
        Finally
            ' For aborts not caused by validation, the dirty flag is cleared and grid permissions
            ' are refreshed before the critical error is raised.
            If IsAbortAndClose AndAlso IsNotValidation Then
                DataBinder.IsDirty = False
                BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Programmatic, Nothing)
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()

        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectPrevious()
        End If

    End Sub

    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order recursively and skips controls whose TabStop is False.
    ''' currentIndex goes 0 to 1 on the first call, so with the default limit of 50, a run of 50
    ''' non-tab-stop controls returns Nothing. It also returns Nothing when the panel has no next
    ''' control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        Else
            Dim ctl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
                Return GetNextControl(ctl, isForward, currentIndex, limit)
            End If
            Return ctl
        End If

    End Function

    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
        ' Wraps around at the ends and descends into nested containers, considering only tab-stop
        ' controls.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        Dim pnl = ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing)
        ' Starts just after the collapse button in the expanded filter panel, so the first
        ' tab-stop filter control after it receives focus.
        pnl.SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

        With Fields
            ' Despite its name, this variable is the content panel, taken from the main form's
            ' dock. If it is not found, neither visibility nor the collapse button permission
            ' changes.
            Dim filterPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If filterPanel IsNot Nothing Then
                filterPanel.Visible = isVisible
                If isVisible Then
                    ' The collapse button is usable only while content shows. Hiding the content
                    ' denies it, so the filters cannot be collapsed with nothing beneath them.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
            End If
        End With

    End Sub

End Class

Public Class Controller

    ''' <summary>
    ''' Handlers are added each time a Controller is constructed. Configuration creates only one,
    ''' which keeps each event bound once.
    ''' </summary>
    Public Sub New(config As Configuration)

        With config
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            ' The four filter-panel buttons all route to BusinessLogic, which decides how
            ' filtering, clearing and collapsing affect the screen.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        End With

    End Sub

End Class

#End Region

End Namespace
