' Runs a list screen for reviewing repatriation asset decisions. This class is the hub that the
' Fields, DataBinder, BusinessLogic, Controller and View objects receive and share. Initialise
' checks the user's permission and then creates those collaborators. ShowScreen clears the cached
' filter and grid items and then calls Refresh. Refresh reloads the filters, decides whether the
' content panel shows, loads the grid tab and collapses or expands the filter panel. Both
' Initialise and Refresh send failures to SetAbortAndClose. When the screen has to abort, they
' report it through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_RepatAssetDecisionReview.List

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration


    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    ''' <summary>
    ''' Refresh copies this flag into IsContentShowing whenever the filters are valid. Refresh also
    ''' sets it to True when the spawn parameters carry a visible filter value.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = False

    Private _SpawnParameters As SpawnParameters


    Public Property IsFilterButtonClicked As Boolean
      Get
        Return _IsFilterButtonClicked
      End Get
      Set(value As Boolean)
        _IsFilterButtonClicked = value
      End Set
    End Property

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    ''' <summary>
    ''' This property is declared without a type, so calls on it such as ActiveControl and
    ''' GetNextControl bind at run time. It looks up the content panel again on every access.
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
    ''' This is True only when the control that has focus on the content panel is named exactly
    ''' "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Me.Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      ' IsInitialised is reset so that the next ShowScreen/Refresh treats the screen as new: the
      ' main filters reload, and content stays hidden unless there is a spawn call value.
      Me.SpawnParameters = spawnParameters
      Me.IsInitialised = False

      ' This clears any abort state left from an earlier run. The access-denied exit below happens
      ' before the Try block, so its Finally check never sees that state.
      Me.ClearAbortAndClose()
      Me.ScreenName = "SalesOrderLine_RepatAssetDecisionReview.List"
      Me.ScreenTitle = "Repat Decision Review"
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Repatriation", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Repatriation"), "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try

        ' The order matters because the Controller constructor attaches handlers from Fields
        ' controls to BusinessLogic methods, so both must exist before it runs. The Nothing checks
        ' keep the existing instances when Initialise runs again, which also stops the handlers
        ' from being attached a second time.
        If _fields Is Nothing Then
          _fields = New Fields(Me)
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
        Me.Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise()

      Catch dataEx As Common.Structures.ScreenDataException
        Me.SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If Me.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Each listed control, covering the export button, the grid tab and every filter control,
    ''' applies its own permission type.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Me.Fields

        .ExportRepatAssedDecisionReviewButton.ControlPermissions.ApplyPermissionType()

        .GridTab.ControlPermissions.ApplyPermissionType()

        .OwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        .CompositeRepatAssetDecisionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .CompositeRepatAssetDecisionByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        .CompositeRepatAssetDecisionDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .IsCompositeLastRepatAssetDecisionFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()

      Me.Fields.Tabs.SuspendDrawing()
      ' Events are suppressed so that clearing the cached filter items does not start the filter
      ' change handlers.
      WFSV.IsSuppressEvents = True

      FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = Nothing

      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.CompositeRepatAssetDecisionID_CACHEITEM = Nothing

      FILTER_PANEL_DATA.CompositeRepatAssetDecisionByUID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetStatusID_CACHEITEM = Nothing

      Grid_DATA.CacheItem = Nothing

      Me.Fields.Grid.Clear()

      WFSV.IsSuppressEvents = False

      Me.Refresh()
      ' This is set only after Refresh, so that the first Refresh still sees IsInitialised as
      ' False.
      Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try

        Me.Fields.Tabs.SuspendDrawing()

        ' The main filters are reloaded on the first refresh, when the binder is dirty, or when
        ' FILTER_PANEL_DATA.IsValid rejects the current fields.
        If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
          _dataBinder.RefreshMainFilters()
        End If

        ' Example: a screen opened without a spawn call value hides its content on the first
        ' Refresh and shows the default tab. A screen spawned with a visible filter value sets
        ' IsFilterButtonClicked instead, so the grid loads straight away.
        If Not _dataBinder.Filters_IsValid() OrElse (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised) Then
          Me.IsContentShowing = False
          Me.Fields.Tabs.SelectDefaultTab(False)
        Else
          If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
            IsFilterButtonClicked = True
          End If
          Me.IsContentShowing = IsFilterButtonClicked
        End If

        ' This also enables or denies the filter collapse button (see SetContentPanelVisibility).
        Me.SetContentPanelVisibility(Me.IsContentShowing)

        ' Only the "Grid" tab loads data, and only while content is showing.
        Select Case Me.Fields.Tabs.SelectedTab

          Case "Grid"

            If Me.IsContentShowing Then
              _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If

            ' An abort during the grid load skips the state refresh and the focus changes. The
            ' Finally block still resumes drawing.
            If Me.IsAbortAndClose Then Exit Sub

        End Select

        Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
        _businessLogic.RefreshState()

        Me.SelectInitialControl()
        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' The filter panel collapses automatically only when content is showing and
        ' WFSV.IsAutoCollapseFilterPanel is set.
        If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
        Else
          RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
        End If

      Catch dataEx As Common.Structures.ScreenDataException
        Me.SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        Me.Fields.Tabs.ResumeDrawing()
        ' The critical error is reported only when the screen is aborting and IsNotValidation is
        ' also true.
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return Me._view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)

      Me._businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()

      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
        Me.Fields.Tabs.SelectNext()
      End If

    End Sub

    Public Overrides Sub SelectPrevious()

      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
        Me.Fields.Tabs.SelectPrevious()
      End If

    End Sub

    Public Overrides Sub SelectInitialControl()

      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.[Select]()
      Else
        Me.SelectFirstFilter()
      End If

    End Sub

    ''' <summary>
    ''' This walks the content panel in tab order and recurses past controls whose TabStop is False.
    ''' currentIndex counts the steps. With the default limit of 50, the 51st step returns Nothing,
    ''' which prevents endless recursion.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

      currentIndex += 1

      If currentIndex > limit Then Return Nothing

      Dim res As Control = Me.Screen.GetNextControl(currentControl, isForward)

      If res IsNot Nothing AndAlso Not res.TabStop Then
        Return Me.GetNextControl(res, isForward, currentIndex, limit)
      Else
        Return res
      End If

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

      ' The three True arguments give tabStopOnly, nested and wrap, so the search stays on tab
      ' stops, enters child containers and wraps around at the end.
      Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstFilter()
      With DirectCast(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control)
        ' Focus lands on the first tab-stop control after the collapse button in the expanded
        ' filter panel.
        .SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
      End With
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

      With Me.Fields

        ' If the content panel cannot be found, neither its visibility nor the collapse button's
        ' permission changes.
        Dim pnlContent As Control = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

        If pnlContent IsNot Nothing Then
          pnlContent.Visible = isVisible
          If isVisible Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
          Else
            ' When the content is hidden, the collapse button is denied, so the filter panel
            ' cannot be collapsed over an empty screen.
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
          End If
        End If

      End With
    End Sub

  End Class
End Namespace
