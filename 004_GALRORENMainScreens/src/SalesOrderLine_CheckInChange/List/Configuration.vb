' Runs the "Check In Differences" list screen: Initialise checks the user's permission, then
' builds Fields, DataBinder, BusinessLogic, Controller and View (each given this configuration)
' and initialises the view. ShowScreen clears cached filter and grid data while events are
' suppressed, calls Refresh, and only then marks the screen initialised. Refresh revalidates the
' filters and decides whether content shows, from filter validity, spawn values and the
' filter-button flag. It then refreshes the grid on the Grid tab and collapses or expands the
' filter panel. Errors in Initialise and Refresh go through SetAbortAndClose and may raise a
' critical screen error.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_CheckInChange.List

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Variables"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    ''' <summary>
    ''' Once True, Refresh shows content whenever the filters are valid. It is set through the
    ''' property or by Refresh when a visible-filter spawn value exists.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = False
    Private _SpawnParameters As SpawnParameters

#End Region

#Region "Properties"

    Public Property IsFilterButtonClicked As Boolean
      Get
        Return _IsFilterButtonClicked
      End Get
      Set(value As Boolean)
        _IsFilterButtonClicked = value
      End Set
    End Property

    Public Property SpawnParameters() As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(ByVal value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    ''' <summary>
    ''' Looks up the content panel on every access. IsCancelButtonActive, GetNextControl and
    ''' SelectNextControl all work through it.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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

    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' True only when the focused control in the content panel is named exactly "CancelButton".
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

#End Region

#Region "Public Methods"

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      ' Resetting this makes the next Refresh act as a first show: it refreshes the main filters,
      ' and it hides content unless a spawn call value is present.
      MyBase.IsInitialised = False
      MyBase.ClearAbortAndClose()

      ScreenName = "SalesOrderLine_CheckInChange.List"
      ScreenTitle = "Check In Differences"

      ' The check runs before any component is built, so a denied user returns here with nothing
      ' created, and the Finally block below never runs.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Check In Differences", False) = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Check In Differences"), "You do not have permission to access to this screen")
        Return
      End If

      Try
        ' The Nothing guards keep existing objects on a repeat Initialise, so the Controller's
        ' handlers are not attached twice. Order matters: Controller's constructor binds to Fields
        ' and BusinessLogic, so both must exist first.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)


        Me.Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Finally runs on success too, but reports only when an abort was flagged.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      Dim fields As Fields = Me.Fields

      With fields
        .ExportReportButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()

        'Filters
        .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
        .CheckedInDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .CheckedInDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .IsServiceContractDiffFilterCheckBox.ControlPermissions.ApplyPermissionType()
      End With

    End Sub

    Public Overrides Sub ShowScreen()

      Me.Fields.Tabs.SuspendDrawing()

      ' So that children panel will not refresh for 2nd time
      WFSV.IsSuppressEvents = True

      ' Clearing the cached client list and grid data means the following Refresh loads them again
      ' instead of reusing the previous results.
      FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing

      Me.Fields.Grid.Clear()

      WFSV.IsSuppressEvents = False

      ' IsInitialised is still False here, so Refresh takes its first-show path; it becomes True
      ' only after that pass.
      Refresh()
      MyBase.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
      Try
        Me.Fields.Tabs.SuspendDrawing()

        ' Filters are rebuilt on the first pass, when the binder is dirty, or when the filter
        ' panel data no longer matches the fields.
        If Not MyBase.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

        ' Example: on a first show with no spawn value, content is hidden and the default tab is
        ' selected. With valid filters and a visible-filter spawn value, the flag becomes True and
        ' content shows. On later refreshes with valid filters, content shows only if the flag is
        ' set.
        If Not _dataBinder.Filters_IsValid OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not MyBase.IsInitialised) Then
          MyBase.IsContentShowing = False
          Me.Fields.Tabs.SelectDefaultTab()
        Else
          If SpawnParameters.HasVisibleFilterSpawnCallValue Then _IsFilterButtonClicked = True
          MyBase.IsContentShowing = _IsFilterButtonClicked
        End If

        SetContentPanelVisibility(IsContentShowing)

        Select Case Me.Fields.Tabs.SelectedTab
          Case "Grid"
            ' Only the Grid tab loads data, and only while content is visible. An abort raised by
            ' the grid refresh returns at once, and Finally still reports it.
            If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            If (IsAbortAndClose) Then Return
        End Select

        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
        _businessLogic.RefreshState()

        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' The panel collapses only when content is showing and the auto-collapse setting is on. In
        ' every other case it is expanded.
        If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

        Me.Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' A critical error is raised only when an abort was flagged and IsNotValidation is True.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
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

      ' Falls back to the first filter when the base class gives no initial control.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstFilter()
      End If
    End Sub

    ''' <summary>
    ''' Walks recursively through the content panel, skipping controls whose TabStop is False.
    ''' currentIndex goes up before the check, so with limit 50 the 51st step returns Nothing. It
    ''' also returns Nothing when the panel has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1

      If currentIndex > limit Then
        Return Nothing
      End If

      Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
        Return GetNextControl(ctl, isForward, currentIndex, limit)
      Else
        Return ctl
      End If

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' Unlike GetNextControl, this moves focus. It lets WinForms skip non-tab-stop controls,
      ' search nested containers and wrap past the end.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' Starts from the collapse button in the expanded filter panel and focuses the next tab-stop
      ' control after it, wrapping if needed.
      Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' While content is hidden, the collapse button is set to AccessDenied, so the filter panel
    ''' cannot be collapsed with nothing to show. If the content panel is not found, neither the
    ''' visibility nor the button changes.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)

      With Me.Fields
        Dim contentPanel As LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

        If contentPanel IsNot Nothing Then
          contentPanel.Visible = isVisible
          If isVisible Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
          End If
        End If

      End With

    End Sub

#End Region

  End Class

End Namespace
