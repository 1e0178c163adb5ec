' Drives the Asset list screen: it checks access, builds the screen's collaborating components
' once, applies control permissions, and decides on each refresh whether the filtered grid content
' is shown. ShowScreen clears the cached filter selections and the grid with events suppressed,
' then calls Refresh, and only afterwards marks the screen initialised. Refresh reloads filter
' data when needed, shows or hides the content panel, refreshes the grid on the Grid tab and then
' button state. Failures in Initialise or Refresh set the abort flag, which is reported to the
' main form as a critical screen error.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Namespace Asset.List

Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  Public Property IsFilterButtonClicked As Boolean = False

  Public Property SpawnParameters As SpawnParameters

  ' Custom Methods
  Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

  ''' <summary>
  ''' Declared without a type, so it is Object and member calls on it, such as ActiveControl, are
  ''' late-bound; it looks up the content panel by its id on every access.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Screen = Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
    End Get
  End Property
  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      BusinessLogic = _businessLogic
    End Get
  End Property
  Friend ReadOnly Property DataBinder As DataBinder
    Get
      DataBinder = _dataBinder
    End Get
  End Property
  Friend ReadOnly Property Fields As Fields
    Get
      Fields = _fields
    End Get
  End Property
  ''' <summary>
  ''' True only when the content panel's focused control is named exactly "CancelButton".
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      IsCancelButtonActive = Me.Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property
  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      CustomMethods = _customMethods
    End Get
  End Property
  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    ' Set the incoming spawn parameters. 
    Me.SpawnParameters = spawnParameters

    ' Do not set IsInitialised yet, as this may be called when 'refreshing'.
    Me.IsInitialised = False
    ' Resets any abort state left from a previous run, so the Finally block below reports only
    ' failures from this call.
    Me.ClearAbortAndClose()
    Me.ScreenName = "Asset.List"
    Me.ScreenTitle = "Assets"

    ' The permission check runs before any component is built, so a denied user exits with no
    ' Fields, view or logic objects created.
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Full List", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Full List"),
                      "You do not have permission to access to this screen")
      Exit Sub
    End If

    Try
      ' Each component is created only when missing, so a repeat call during a refresh reuses the
      ' existing instances and their state.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      _customMethods.Initialise()

      Me.Fields.Tabs.SelectDefaultTab(True)

      _view.Initialise()

    Catch sde As GALROREN.Common.Structures.ScreenDataException
      Me.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

    Catch e As Exception
      Me.SetAbortAndClose(e)

    Finally
      ' Runs after both success and failure; only a set abort flag escalates to the main form.
      If Me.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub
  Public Overrides Sub ApplyInitialPermissions()
    ' Every filter and button control is listed by hand, so a control added to the screen gets no
    ' permission applied until it is added here.
    With Me.Fields
      .ExportAssetsReportButton.ControlPermissions.ApplyPermissionType()
      .GridTab.ControlPermissions.ApplyPermissionType()
      .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
      .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .InStockHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
      .InStockStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
      .InStockStockLocationNoFilterTextBox.ControlPermissions.ApplyPermissionType()
      .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .CompositeOwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
      .ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .WorkflowTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .BadgeClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .LabelClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ManufactureYearFilterComboBox.ControlPermissions.ApplyPermissionType()
      .FilterAssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ReturnReasonIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .FilterServiceTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .CriticalFailureCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .DeliveryFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .DeliveryToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .HasNoManufactureYearFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsInStorageFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsNotInStorageFilterCheckBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
  Public Overrides Sub ShowScreen()

    Me.Fields.Tabs.SuspendDrawing()

    ' Events are suppressed while cached filter selections and grid rows are cleared, so handlers
    ' do not react to these resets as user changes.
    WFSV.IsSuppressEvents = True
    FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.BadgeClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.LabelClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ManufactureYear_CACHEITEM = Nothing
    FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.FilterServiceTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM = Nothing
    Grid_DATA.CacheItem = Nothing

    Me.Fields.Grid.Clear()
    WFSV.IsSuppressEvents = False

    ' IsInitialised is still False during this call, which makes Refresh reload the main filters
    ' and keep content hidden unless a spawn call supplied values.
    Me.Refresh()

    Me.IsInitialised = True
  End Sub
  Public Overrides Sub Refresh()

    Try

      ' Drawing is resumed in this method's Finally block whatever the outcome.
      Me.Fields.Tabs.SuspendDrawing()

      ' When coming from the File->Refresh option, the view is refreshing, which needs to refresh the populated 'filter' data.
      ' Note that this does not bind the user's inputs. They need to be dirty here, after the screen has been initialised (in ShowScreen()),
      ' to trigger a rebind after SmartMenu user refresh selections.
      If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshMainFilters()

      ' Show content panel if all criteria are present via a spawn call
      ' Otherwise, we need to hide the content until valid parameters are provided via interamtion / selection.
      If Not _dataBinder.Filters_IsValid() OrElse (Not Me.SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised) Then
        ' Content stays hidden when the filters are invalid, or on the first show with no spawn
        ' values; for example, opening the screen from the menu with no parameters leaves only the
        ' filter panel visible.
        Me.IsContentShowing = False
        Me.Fields.Tabs.SelectDefaultTab(False)
      Else
        If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
          ' A spawn call carrying visible filter values acts like a filter button click, so the
          ' grid loads without the user pressing it.
          Me.IsFilterButtonClicked = True
        End If
        ' With valid filters, content shows only once the filter button has been clicked, either
        ' by the user or through the spawn values above.
        Me.IsContentShowing = Me.IsFilterButtonClicked
      End If
      Me.SetContentPanelVisibility(Me.IsContentShowing)

      Select Case Me.Fields.Tabs.SelectedTab
        Case "Grid"
          ' Grids load only when the Grid tab is selected and content is visible; an abort raised
          ' while loading skips the state and focus steps, and the Finally block still runs.
          If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
          If Me.IsAbortAndClose Then Exit Sub
      End Select

      ' Refresh filter panel scrollbars.
      Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

      ' Set button state after refreshing grids.
      _businessLogic.RefreshState()
      ' Focus is set after RefreshState so it lands on a control whose enabled state is already
      ' current.
      Me.SelectInitialControl()

      If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

      ' Set the screen UI state as required.
      If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
        ' The filter panel collapses only when content is visible and the auto-collapse setting is
        ' on; otherwise it is expanded.
        App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
      Else
        App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
      End If

    Catch sde As GALROREN.Common.Structures.ScreenDataException
      Me.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

    Catch e As Exception
      Me.SetAbortAndClose(e)

    Finally
      Me.Fields.Tabs.ResumeDrawing()

      ' A critical error is raised only if the abort is not a validation case.
      If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
        My.Forms.MainForm.ScreenCriticalError(Me)
      End If

    End Try
  End Sub
  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function
  Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub
  Public Overrides Sub SelectNext()
    If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
  End Sub
  Public Overrides Sub SelectPrevious()
    If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
  End Sub
  Public Overrides Sub SelectInitialControl()
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      SelectFirstFilter()
    End If
  End Sub
  ''' <summary>
  ''' Walks the tab order from currentControl, skipping controls whose TabStop is False by calling
  ''' itself again; currentIndex counts lookups, so with the default limit of 50 the 51st call
  ''' returns Nothing rather than looping through a cycle of non-tab-stop controls. Returns Nothing
  ''' also when the container finds no next control.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean,
                                 Optional ByVal currentIndex As Integer = 0,
                                 Optional ByVal limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then Return Nothing
    Dim nextCtl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    If nextCtl IsNot Nothing AndAlso nextCtl.TabStop = False Then
      Return GetNextControl(currentControl:=nextCtl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
    Else
      Return nextCtl
    End If
  End Function
  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    ' Unlike GetNextControl, this moves focus directly, honouring tab stops, nested containers and
    ' wrapping at the end of the tab order.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub
  Friend Sub SelectFirstFilter()
    ' Starting from the collapse button, focus moves to the next tab-stop control in the expanded
    ' filter panel, which is taken as the first filter.
    Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub
  ''' <summary>
  ''' When the content panel cannot be found, neither its visibility nor the collapse button's
  ''' permission changes.
  ''' </summary>
  Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
    With Me.Fields
      Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      If contentPanel IsNot Nothing Then
        contentPanel.Visible = isVisible
        If isVisible Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        Else
          ' While content is hidden the collapse button is denied, so the filter panel cannot be
          ' collapsed and leave the screen blank.
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
        End If
      End If
    End With
  End Sub
End Class

End Namespace
