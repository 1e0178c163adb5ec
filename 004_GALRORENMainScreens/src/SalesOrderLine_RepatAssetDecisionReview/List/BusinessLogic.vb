' Drives a filtered list screen: filter-panel handlers check the filters, drop the cached grid
' data and hide the results. Filter and Clear then refresh the screen through the configuration,
' and the grid tab reloads its data when needed. The grid's buttons and double-click open asset or
' sales order detail screens, and the export button builds an Excel report from the current filter
' values. Shared state lives in `_cfg`, `Grid_DATA.CacheItem` and `_cfg.IsFilterButtonClicked`.
' Every filter change ends in `RefreshState`, which disables export while the cache holds no rows.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.RepatAssetDecisionReview.Excel
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_RepatAssetDecisionReview.List
Public Class BusinessLogic
  ''' <summary>
  ''' Screen configuration passed in at construction; every handler reaches fields, data binder,
  ''' flags and abort handling through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Set only by `RefreshState`, so it stays Nothing until that method has run once.
  ''' </summary>
  Private _currentState As State
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

#Region "Initialisation"

  Public Sub New(ByVal config As Configuration)
    Me._cfg = config
  End Sub

#End Region

  ''' <summary>
  ''' Passes the ten filter values to `Report` by position, so their order must match the `Report`
  ''' constructor's parameter order.
  ''' </summary>
  Public Sub ExportRepatAssedDecisionReviewButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Try
        Dim rh As New ReportHelper(New Report(.OwnerClientIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .CompositeRepatAssetDecisionIDFilterComboBox.SelectedValue, .CompositeRepatAssetDecisionByUIDFilterComboBox.SelectedValue, .CompositeRepatAssetDecisionDateFilterDatePicker.Value, .IsCompositeLastRepatAssetDecisionFilterCheckBox.IsChecked.Value, .AssetModelIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .AssetStatusIDFilterComboBox.SelectedValue, CStr(.AssetSerialNoFilterTextBox.Value)))

        ' A False result means the workbook was not opened; `ErrorMessage` then carries the reason
        ' shown to the user.
        If Not rh.OpenAsExcel() Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(rh.ErrorMessage, False)
        End If

      Catch ex As CacheItemException
        ' Both catch blocks log first and then show a message without setting abort, so a failed
        ' export leaves the screen open. `CacheItemException` shows its user-facing text, and
        ' anything else shows its raw message.
        MainForm.LogCustomMethodException(ex)
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        MessageBoxHelper.ShowOK(ex.Message)
      End Try
    End With
  End Sub

#Region "Key Handling"

  ''' <summary>
  ''' Each recognised shortcut exits as soon as it is handled, so at most one branch acts per key
  ''' press; other keys pass through with no effect.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        ' F11, and Alt+C below, are matched only so that nothing else in this handler reacts to
        ' them.
        If e.KeyCode = Keys.F11 Then
          Exit Sub
        End If

        'if alt + c is pressed we do nothing
        If e.Alt And e.KeyCode = Keys.C Then
          Exit Sub
        End If

        'highlight expand/collapse button
        If e.KeyCode = Keys.F4 Then
          ' A zero-width expanded-filter column means the panel is collapsed, so the expand button
          ' is highlighted; otherwise the collapse button is.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Exit Sub
        End If

        'filter
        If e.Alt And e.KeyCode = Keys.F Then
          ' The shortcut acts only when the button is currently Enabled, so Alt+F cannot bypass a
          ' disabled Filter button; focus moves to the button before the same click handler runs.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If

        'clear filter
        If e.Alt And e.KeyCode = Keys.L Then
          ' Alt+L is guarded the same way against a disabled Clear button before the clear handler
          ' runs.
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If

      End With
    Catch ex As ScreenDataException
      ' Any failure marks the screen for abort, and the Finally block then reports it as a
      ' critical error whenever the abort flag is set.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region "Grids"

  Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
    ' The grid is initialised on the first tab refresh that finds it uninitialised, never before.
    If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
    ' Reloads when the screen is not yet initialised, the grid is dirty or the grid data is not
    ' valid; after a reload the grid's dependency permission is set to Enabled.
    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End If
  End Sub

  Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
    With _cfg.Fields
      ' Button names other than the two below fall through with no action.
      Select Case buttonName

        Case "GRID_EDITASSETBUTTON"
          ' Both cases use a Nothing `SalesOrderLineID` as the guard, so a row without a sales
          ' order line opens nothing. This one passes the row's `AssetID` to the asset details
          ' screen.
          If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then
            'do nothing
          Else
            App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration), New Screens.Asset.Details.SpawnParameters With {.AssetID = row.Value(Fields.Grid_Columns.AssetID)})
          End If

        Case "GRID_EDITSALESORDERBUTTON"
          ' Same guard, but the row's `SalesOrderID` is passed to the sales order details screen.
          If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then
            'do nothing
          Else
            App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)})
          End If
      End Select
    End With
  End Sub

  Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
    ' Double-click acts like the edit-asset button when the first dropdown menu item is Enabled.
    ' It also does so when that item is ReadOnly but is neither a data action nor modal.
    With _cfg.Fields
      'open grid item in edit asset
      If Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse _
         (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso _
          Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso _
          Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) Then
        Grid_ButtonClick(sender, "GRID_EDITASSETBUTTON", row)
      End If
    End With
  End Sub

#End Region

#Region "Filters"

  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' Dropping the cached rows forces the next grid load to fetch fresh data for the current
      ' filters.
      Grid_DATA.CacheItem = Nothing

      ' The flag is set before `Refresh` so that the refresh runs with it already True.
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End With
  End Sub

  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' Drops the cached rows, as Filter does, so no earlier results survive the clear.
      Grid_DATA.CacheItem = Nothing

      ' A fresh `SpawnParameters` replaces the values the screen was opened with, so those values
      ' are not applied again by the refresh.
      _cfg.SpawnParameters = New SpawnParameters
      .OwnerClientIDFilterComboBox.SelectedValue = Nothing
      .AssetTypeIDFilterComboBox.SelectedValue = Nothing
      .CompositeRepatAssetDecisionIDFilterComboBox.SelectedValue = Nothing
      .CompositeRepatAssetDecisionByUIDFilterComboBox.SelectedValue = Nothing
      .CompositeRepatAssetDecisionDateFilterDatePicker.Value = Nothing
      .IsCompositeLastRepatAssetDecisionFilterCheckBox.IsChecked = False
      .AssetModelIDFilterComboBox.SelectedValue = Nothing
      .LocationIDFilterComboBox.SelectedValue = Nothing
      .AssetStatusIDFilterComboBox.SelectedValue = Nothing
      .AssetSerialNoFilterTextBox.Value = Nothing

      ' The flag is reset before `Refresh`, the reverse of `FilterButton_Click`.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With
  End Sub

  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    ' After collapsing, focus moves to the first control of the content panel, so keyboard users
    ' are not left on a hidden filter.
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
  End Sub

  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    ' After expanding, focus goes to the first filter control.
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' Each filter-change handler follows the same steps. The Filter button's modal permission tracks
  ''' `Filters_IsValid`, and the cached rows are dropped. Once the screen is initialised, results
  ''' are hidden and the filter-clicked flag is cleared. Because the cache is now Nothing,
  ''' `RefreshState` disables export until Filter is clicked again.
  ''' </summary>
  Public Sub OwnerClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        ' Before initialisation completes, changes made while the screen is being set up leave the
        ' content panel and flag alone.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Besides the common steps, the asset type controls the asset model filter, whose selection is
  ''' always cleared first.
  ''' </summary>
  Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        'AssetModelID filter loading
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          ' Loads only the models for the chosen asset type; a failed load is raised as
          ' `ScreenDataException`, so the screen aborts.
          FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue)
          If FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success = False Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
          End If

          ' Events are suppressed while the model list is filled, so the model box's own change
          ' handler does not run part-way through the fill.
          WFSV.IsSuppressEvents = True
          .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
          WFSV.IsSuppressEvents = False
          .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        Else
          ' With no asset type selected, the model list is emptied and made read-only, so a model
          ' cannot be chosen without a type.
          .AssetModelIDFilterComboBox.Clear()
          .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Follows the common steps only; a change here invalidates any results already shown.
  ''' </summary>
  Public Sub CompositeRepatAssetDecisionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the other filters, with no dependent controls to reload.
  ''' </summary>
  Public Sub CompositeRepatAssetDecisionByUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Also runs when the Leave handler below resets an out-of-range date to Nothing, so results are
  ''' hidden in that case too.
  ''' </summary>
  Public Sub CompositeRepatAssetDecisionDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' A toggle in either direction counts as a filter change and drops the cached rows.
  ''' </summary>
  Public Sub IsCompositeLastRepatAssetDecisionFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Also runs when the asset type handler clears this selection, except during the suppressed list
  ''' fill.
  ''' </summary>
  Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Besides the common steps, the selected location is passed to `FilterAutoPopulateHelper`;
  ''' clearing the box passes Nothing.
  ''' </summary>
  Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Follows the common steps only.
  ''' </summary>
  Public Sub AssetStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Runs on every text change, so each typed character drops the cached rows and hides results
  ''' until Filter is clicked again.
  ''' </summary>
  Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region "Enhanced Filter Panel events"

  'date filters using MinValue and MaxValue properties
  Public Sub CompositeRepatAssetDecisionDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
    ' Runs when focus leaves the date picker. With MinValue 01/01/2000, an entry of 15/06/1999
    ' shows "cannot be before 01/01/2000" and clears the value. The second check then finds no
    ' value, so only one message appears.
    With _cfg.Fields
      If .CompositeRepatAssetDecisionDateFilterDatePicker.Value.HasValue AndAlso .CompositeRepatAssetDecisionDateFilterDatePicker.Value < .CompositeRepatAssetDecisionDateFilterDatePicker.MinValue Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Repat Asset Decision Date' cannot be before {0:dd/MM/yyyy}", .CompositeRepatAssetDecisionDateFilterDatePicker.MinValue), False)

        .CompositeRepatAssetDecisionDateFilterDatePicker.Value = Nothing
      End If
      If .CompositeRepatAssetDecisionDateFilterDatePicker.Value.HasValue AndAlso .CompositeRepatAssetDecisionDateFilterDatePicker.Value > .CompositeRepatAssetDecisionDateFilterDatePicker.MaxValue Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Repat Asset Decision Date' cannot be after {0:dd/MM/yyyy}", .CompositeRepatAssetDecisionDateFilterDatePicker.MaxValue), False)

        .CompositeRepatAssetDecisionDateFilterDatePicker.Value = Nothing
      End If
    End With
  End Sub

#End Region

#Region "State"

  ''' <summary>
  ''' HasNoGridData is True when no cache item exists or when `GeneralHelpers.IsEmpty` reports its
  ''' data empty. For example, right after any filter change the cache is Nothing, so the value is
  ''' True.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Dim hasNoGridData = (Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

      Dim newState As New State(hasNoGridData)

      Return newState
    End With
  End Function

  ''' <summary>
  ''' Permissions are reset before the state rule is applied, so a Disabled state from an earlier
  ''' call does not linger once rows exist. The rule is then applied, and any failure aborts the
  ''' screen as in the other handlers.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        _currentState = GetState()

        .GridTab.ControlPermissions.ResetState()
        .ExportRepatAssedDecisionReviewButton.ControlPermissions.ResetState()

        If _currentState.HasNoGridData Then
          .ExportRepatAssedDecisionReviewButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If
        .ExportRepatAssedDecisionReviewButton.ControlPermissions.ApplyPermissionType()

        .GridTab.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

End Class

End Namespace
