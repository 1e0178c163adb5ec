' Coordinates the users list screen around the lifecycle that the base Configuration drives.
' Initialise checks the "Users" permission and then creates the fields, data binder, business
' logic, controller and view, reusing any already made. ShowScreen clears the cached role list and
' grid data, then calls Refresh. Refresh reloads the filters when needed, decides whether content
' shows, refreshes the grid and state, sets focus and collapses or expands the filter panel.
' Failures go through SetAbortAndClose, and the Finally blocks report them to the main form as a
' critical screen error; the remaining members handle keys, tab order and content visibility.
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace DBUser.List

  ''' <summary>
  ''' The users list screen: program users filtered by role, active, use case 4 and search
  ''' text, with Add, Export and per-row edit, verify and password reset. Written after ErrorLog.List's.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' These parts are created once in Initialise and kept when the same configuration is
    ''' initialised again.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    ''' <summary>
    ''' Starts True, so once the filters are valid the first Refresh shows the content without
    ''' waiting for the Filter button.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    ''' <summary>
    ''' Set from the parameters given to Initialise; Refresh reads HasVisibleFilterSpawnCallValue
    ''' and the data binder reads HasSpawnCallValue and UserRoleID.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Declared without a type, so it returns Object and the GetNextControl and SelectNextControl
    ''' calls made through it resolve at run time.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
    ''' <summary>
    ''' True when the focused control inside the content panel is named "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Me.Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    ''' <summary>
    ''' Parameters are stored and IsInitialised reset before anything else, so that the next Refresh
    ''' and RefreshMainFilters take the first-load path.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = parameters
      Me.IsInitialised = False

      Me.ClearAbortAndClose()

      Me.ScreenName = "DBUser.List"
      Me.ScreenTitle = "Users"

      ' On access denied it returns before any part is created, so Fields can still be Nothing
      ' afterwards.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Users", False) = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Users"), "You do not have permission to access to this screen", "Initialise")
        Return
      End If

      Try

        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        Fields.Tabs.SelectDefaultTab(True)

        _view.Initialise()

      Catch e As ScreenDataException
        Me.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, Nothing, Nothing, "Initialise")
      Catch ex As Exception
        Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, Nothing, "Initialise")
      Finally
        If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try

    End Sub
    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .GridTab.ControlPermissions.ApplyPermissionType
        .AddDBUserButton.ControlPermissions.ApplyPermissionType
        .ExportReportButton.ControlPermissions.ApplyPermissionType
        .UserRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType
        .IsCompositeActiveFilterCheckBox.ControlPermissions.ApplyPermissionType
        .IsUseCase4AuthorisedFilterCheckBox.ControlPermissions.ApplyPermissionType
        .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType
      End With

    End Sub

    ''' <summary>
    ''' Events are suppressed while the cached role list and grid data are cleared, so neither is
    ''' reused from an earlier showing. IsInitialised turns True only after Refresh, so this Refresh
    ''' still runs with first-load defaults.
    ''' </summary>
    Public Overrides Sub ShowScreen()

      Me.Fields.Tabs.SuspendDrawing()
      WFSV.IsSuppressEvents = True

      FILTER_PANEL_DATA.UserRoleID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing

      Me.Fields.Grid.Clear()

      WFSV.IsSuppressEvents = False
      Me.Refresh()

      Me.IsInitialised = True

    End Sub
    Public Overrides Sub Refresh()

      Try

        Fields.Tabs.SuspendDrawing()

        ' Filters reload on first load, when the binder is dirty or when the cached filter data is
        ' no longer valid.
        If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
          _dataBinder.RefreshMainFilters()
        End If

        If Not _dataBinder.Filters_IsValid() Then
          Me.IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          ' On first load, a spawn that asks for visible filters shows the content straight away.
          If Not Me.IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then Me.IsFilterButtonClicked = True
          Me.IsContentShowing = Me.IsFilterButtonClicked
        End If

        SetContentPanelVisibility(Me.IsContentShowing)

        ' Only the Grid tab refreshes data, and only while content shows. Exit Sub inside the Try
        ' still runs Finally, which reports the abort.
        Select Case Me.Fields.Tabs.SelectedTab
          Case "Grid"
            If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            If Me.IsAbortAndClose Then Exit Sub
        End Select

        Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

        Me._businessLogic.RefreshState()

        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

        ' The filter panel collapses only when content shows and the auto-collapse setting is on;
        ' otherwise it is expanded.
        If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
        End If
        Me.Fields.Tabs.ResumeDrawing()

      Catch gse As ScreenDataException
        Me.SetAbortAndClose(gse, gse.Message, gse.ParameterText, gse.UserErrorMessage, Nothing, Nothing, "Refresh")
      Catch e As Exception
        Me.SetAbortAndClose(e, Nothing, Nothing, Nothing, Nothing, Nothing, "Refresh")
      Finally
        ' Unlike Initialise, the critical error is reported here only when IsNotValidation is also
        ' true.
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' The null checks cover calls made while Fields is still Nothing, as after a denied
    ''' Initialise.
    ''' </summary>
    Public Overrides Sub SelectNext()
      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
        Me.Fields.Tabs.SelectNext
      End If
    End Sub
    Public Overrides Sub SelectPrevious()
      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
        Me.Fields.Tabs.SelectPrevious
      End If
    End Sub
    Public Overrides Sub SelectInitialControl()

      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus
        Me.InitialControl.Select
      Else
        SelectFirstFilter()
      End If

    End Sub

    ''' <summary>
    ''' Walks the tab order from currentControl, recursing past controls whose TabStop is off. With
    ''' the default limit of 50, lookups run for currentIndex 1 to 50 and the 51st call returns
    ''' Nothing; Nothing also comes back when no next control exists.
    ''' </summary>
    Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
      currentIndex += 1
      If currentIndex > limit Then Return Nothing ' Recursive failsafe.
      Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If ctl IsNot Nothing AndAlso Not ctl.TabStop Then Return GetNextControl(ctl, isForward, currentIndex, limit)
      Return ctl
    End Function
    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
      ' Unlike GetNextControl, this lets WinForms choose the control, counting only tab stops,
      ' entering nested containers and wrapping past the end.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Focus goes to the first tab stop after the collapse button inside the expanded filter panel,
    ''' which is the first filter control in View's layout.
    ''' </summary>
    Friend Sub SelectFirstFilter()
      CType(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub
    ''' <summary>
    ''' If the content panel is not found, neither its visibility nor the collapse button changes.
    ''' While content is hidden, the collapse button is denied, so the filter panel cannot be
    ''' collapsed.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)

      With Me.Fields
        Dim panel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        If panel IsNot Nothing Then
          panel.Visible = isVisible
          If isVisible Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
          End If
        End If
      End With

    End Sub

  End Class
End Namespace
