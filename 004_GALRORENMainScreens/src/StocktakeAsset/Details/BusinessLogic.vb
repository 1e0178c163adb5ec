' Drives the stocktake asset details screen: it responds to its buttons, grid, filter controls and
' keys, and keeps control permissions in step with the data. Every handler works through the
' shared Configuration held in _cfg, which provides the Fields, the DataBinder, the filter flags
' and Refresh. GetState reads the current field values into a State snapshot. RefreshState and
' RefreshState_StocktakeAssetGrid then reset each affected permission, disable it for each
' matching condition and apply the result. Filter edits clear the grid's cached data, which the
' snapshot reports as an invalid grid. Most handlers send a ScreenDataException or any other
' exception to SetAbortAndClose and report a critical error in Finally.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports Common = GALROREN.Common

Namespace StocktakeAsset.Details
Public Class BusinessLogic

  #Region "State"

  ''' <summary>
  ''' The screen configuration every handler reads and changes. It is set only by the constructor.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Holds the snapshot taken by the last RefreshState call. RefreshState_StocktakeAssetGrid takes
  ''' its own local snapshot and leaves this one unchanged.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State


  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  #End Region

  #Region "Interface"

  ''' <summary>
  ''' Opens the asset editor as a dialog for the current stocktake and stocktake stock location,
  ''' then refreshes the screen whatever the dialog returned.
  ''' </summary>
  Public Sub ADDSTOCKTAKEASSETBUTTON_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.StocktakeAsset.Editor.Configuration), New Screens.StocktakeAsset.Editor.SpawnParameters With {.StocktakeID = _cfg.Fields.StocktakeID, .StocktakeStockLocationID = _cfg.Fields.StocktakeStockLocationID})
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Opens the stock-cage-complete editor for the current stocktake stock location. If the dialog
  ''' was not cancelled, its returned fields go to the custom post-navigation method.
  ''' </summary>
  Public Sub EDITSTOCKTAKESTOCKLOCATION_STOCKCAGECOMPLETEBUTTON_Click(sender As Object, e As EventArgs)
    Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult
    With _cfg.Fields
      result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.StocktakeStockLocation_StockCageComplete.Editor.Configuration), New Screens.StocktakeStockLocation_StockCageComplete.Editor.SpawnParameters With {.StocktakeStockLocationID = _cfg.Fields.StocktakeStockLocationID})
      ' Any result other than Cancel runs the post-navigation step, and a message is shown only
      ' when that step supplies one.
      If result.Result <> Windows.Forms.DialogResult.Cancel Then
        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.EDITSTOCKTAKESTOCKLOCATION_STOCKCAGECOMPLETEBUTTON_PostNav(sender, e, result.Fields)
          If _cfg.CustomMethodResult.HasMessage Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          Exit Sub
        End Try

      End If
      ' On Cancel, focus returns to the first filter.
      If result.Result = Windows.Forms.DialogResult.Cancel Then
        _cfg.SelectFirstFilter()
      End If
    End With
  End Sub

  ''' <summary>
  ''' Opens the parent stocktake's details screen as a normal screen rather than a dialog.
  ''' </summary>
  Public Sub EDITSTOCKTAKEBUTTON_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.Stocktake.Details.Configuration), New Screens.Stocktake.Details.SpawnParameters With {.StocktakeID = _cfg.Fields.StocktakeID}, False)
    End With
  End Sub

  ''' <summary>
  ''' Handles the screen's keyboard shortcuts. F11 and Alt+C are deliberately left untouched. F4
  ''' highlights whichever filter-panel button would change the panel's current state. Alt+F and
  ''' Alt+L run the filter and clear-filter handlers, but only when those buttons are currently
  ''' enabled.
  ''' </summary>
  Public Sub KeyDown( e As System.Windows.Forms.KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Windows.Forms.Keys.F11 Then

          '-- Don't trap this one for screen
        ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then

          '-- Do nothing for Alt+C
        ElseIf e.KeyCode = Windows.Forms.Keys.F4 Then

          ' A width of 0 for the expanded filter column means the panel is collapsed, so the
          ' expand button is highlighted. Otherwise the collapse button is highlighted.
          If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then

            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else

            _cfg.Fields.FilterPanelCollapseButton.Highlight()

          End If

        ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.F Then

          ' Checking the button's current permission first stops the shortcut from filtering while
          ' the button is disabled, for example while the filters are invalid.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If

        ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.L Then

          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
        End If

      End With

      ' The Finally block still runs after this exit. It has no effect here because no abort was
      ' flagged.
      Exit Sub

    Catch dex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      ' Any failure flagged by either catch above is turned into a critical screen error at this
      ' point.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Refreshes the asset tab's grid. It initialises the grid only once and always recomputes the
  ''' column permissions. It reloads data only when the screen is not yet initialised, the grid is
  ''' dirty or its cached data is no longer valid.
  ''' </summary>
  Public Sub RefreshGrids_StocktakeAssetTab(sender As Object, e As EventArgs)
    If Not _cfg.Fields.StocktakeAssetGrid.IsInitialised Then
      _cfg.Fields.StocktakeAssetGrid.Initialise()
    End If
    _cfg.BusinessLogic.RefreshState_StocktakeAssetGrid()
    If Not _cfg.IsInitialised _
OrElse _cfg.Fields.StocktakeAssetGrid.IsDirty _
OrElse Not StocktakeAssetGrid_DATA.IsValid() Then
      ' After a reload, the grid's dependency permission is set to Enabled.
      _cfg.DataBinder.Refresh_StocktakeAssetGrid()
_cfg.Fields.StocktakeAssetGrid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
    
    End If
  End Sub

  ''' <summary>
  ''' Recomputes which grid columns and menu items are disabled. Each one is reset first, then
  ''' disabled by its condition, then applied. Without the reset, a Disabled setting from an earlier
  ''' state would remain.
  ''' </summary>
  Public Sub RefreshState_StocktakeAssetGrid()
    Try
      With _cfg.Fields
        Dim s As State = GetState()
.StocktakeAssetGrid.ControlPermissions.ResetState()
        Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(3).ControlPermissions.ResetState()
        Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.ResetState()
        Fields.StocktakeAssetGrid_Columns.ReSortStockLayerStockLocationFullName.ControlPermissions.ResetState()
        Fields.StocktakeAssetGrid_Columns.TempStockLocationFullName.ControlPermissions.ResetState()
        Fields.StocktakeAssetGrid_Columns.DispatchOrderNo.ControlPermissions.ResetState()
        ' For example, when s.IsStockCageAssetWithoutResort is True and
        ' s.IsNotStockCageAssetWithoutResort is False, the resort column and menu item 3 are
        ' disabled. The temp column and menu item 4 keep their reset state.
        If (s.IsNotDispatchPalletAssetWithReSort) Then Fields.StocktakeAssetGrid_Columns.DispatchOrderNo.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
        If (s.IsNotStockCageAssetWithoutResort) Then Fields.StocktakeAssetGrid_Columns.TempStockLocationFullName.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
        If (s.IsStockCageAssetWithoutResort) Then Fields.StocktakeAssetGrid_Columns.ReSortStockLayerStockLocationFullName.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
        If (s.IsStockCageAssetWithoutResort) Then Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(3).ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
        If (s.IsNotStockCageAssetWithoutResort) Then Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
        
        ' The permissions take effect only after this apply step, so every condition must be set
        ' before it runs.
        Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(3).ControlPermissions.ApplyPermissionType()
        Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.ApplyPermissionType()
        Fields.StocktakeAssetGrid_Columns.ReSortStockLayerStockLocationFullName.ControlPermissions.ApplyPermissionType()
        Fields.StocktakeAssetGrid_Columns.TempStockLocationFullName.ControlPermissions.ApplyPermissionType()
        Fields.StocktakeAssetGrid_Columns.DispatchOrderNo.ControlPermissions.ApplyPermissionType
      End With
    Catch dex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub



  ''' <summary>
  ''' Dispatches the grid's row buttons by name. Every case first requires a StocktakeAssetID in the
  ''' row, so a row without one opens nothing. The location buttons read the current, expected,
  ''' resort or temp location ID from the row and cast it to a nullable integer for the spawned
  ''' screen.
  ''' </summary>
  Public Sub StocktakeAssetGrid_ButtonClick(sender As Object, buttonName As String, row As WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "STOCKTAKEASSETGRID_EDITASSETBUTTON"
          If row(.StocktakeAssetGrid_Columns.StocktakeAssetID) IsNot Nothing Then
            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration), New Screens.Asset.Details.SpawnParameters With {.AssetID = row(Fields.StocktakeAssetGrid_Columns.AssetID)}, False)
          End If
        Case "STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
          If row(.StocktakeAssetGrid_Columns.StocktakeAssetID) IsNot Nothing Then
            ' The stock-cage and dispatch-pallet checks are independent. Each one opens its own
            ' details screen when its row flag is true.
            If row(Fields.StocktakeAssetGrid_Columns.IsNotDispatchPallet) Then RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.StockLocation_StockCage.Details.Configuration), New Screens.StockLocation_StockCage.Details.SpawnParameters With {.StockLocationID = CType(row(Fields.StocktakeAssetGrid_Columns.StockLocationID), System.Nullable(Of Integer))}, False)
            If row(Fields.StocktakeAssetGrid_Columns.IsDispatchPallet) Then RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.StockLocation_DispatchPallet.Details.Configuration), New Screens.StockLocation_DispatchPallet.Details.SpawnParameters With {.StockLocationID = CType(row(Fields.StocktakeAssetGrid_Columns.StockLocationID), System.Nullable(Of Integer))}, False)
          End If
        Case "STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGE_EXPECTEDBUTTON"
          If row(.StocktakeAssetGrid_Columns.StocktakeAssetID) IsNot Nothing Then
            If row(Fields.StocktakeAssetGrid_Columns.IsNotExpectedInDispatchPallet) Then RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.StockLocation_StockCage.Details.Configuration), New Screens.StockLocation_StockCage.Details.SpawnParameters With {.StockLocationID = CType(row(Fields.StocktakeAssetGrid_Columns.ExpectedStockLocationID), System.Nullable(Of Integer))}, False)
            If row(Fields.StocktakeAssetGrid_Columns.IsExpectedInDispatchPallet) Then RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.StockLocation_DispatchPallet.Details.Configuration), New Screens.StockLocation_DispatchPallet.Details.SpawnParameters With {.StockLocationID = CType(row(Fields.StocktakeAssetGrid_Columns.ExpectedStockLocationID), System.Nullable(Of Integer))}, False)
          End If
        Case "STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGE_RESORTBUTTON"
          If row(.StocktakeAssetGrid_Columns.StocktakeAssetID) IsNot Nothing Then
            If row(Fields.StocktakeAssetGrid_Columns.IsNotReSortedToDispatchPallet)Then RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.StockLocation_StockCage.Details.Configuration), New Screens.StockLocation_StockCage.Details.SpawnParameters With {.StockLocationID = CType(row(Fields.StocktakeAssetGrid_Columns.ReSortStockLocationID), System.Nullable(Of Integer))}, False)
            If row(Fields.StocktakeAssetGrid_Columns.IsReSortedToDispatchPallet) Then RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.StockLocation_DispatchPallet.Details.Configuration), New Screens.StockLocation_DispatchPallet.Details.SpawnParameters With {.StockLocationID = CType(row(Fields.StocktakeAssetGrid_Columns.ReSortStockLocationID), System.Nullable(Of Integer))}, False)
          End If
        ' The temp location always opens the stock cage screen, with no check for a dispatch
        ' pallet.
        Case "STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGE_TEMPBUTTON"
          If row(.StocktakeAssetGrid_Columns.StocktakeAssetID) IsNot Nothing Then
            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.StockLocation_StockCage.Details.Configuration), New Screens.StockLocation_StockCage.Details.SpawnParameters With {.StockLocationID = CType(row(Fields.StocktakeAssetGrid_Columns.TempStockLocationID), System.Nullable(Of Integer))}, False)
          End If
      End Select
    End With
  End Sub

  ''' <summary>
  ''' Runs the edit-asset button on double-click only when menu item 0 is usable. Item 0 qualifies
  ''' when it is fully enabled, or when it is read-only enabled and is neither a data action nor
  ''' modal.
  ''' </summary>
  Friend Sub StocktakeAssetGrid_RowDoubleClick(sender As Object, row As WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      If Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled _
      OrElse (Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EnabledReadOnly AndAlso Not Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) Then

        StocktakeAssetGrid_ButtonClick(sender, "STOCKTAKEASSETGRID_EDITASSETBUTTON", row)

      End If
    End With
  End Sub


  ''' <summary>
  ''' Clearing the cached grid data makes the next refresh reload it. The flag records that the user
  ''' applied the filters.
  ''' </summary>
  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      StocktakeAssetGrid_DATA.CacheItem = Nothing
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End With
  End Sub


  ''' <summary>
  ''' Resets the spawn parameters and every filter control to empty or unchecked, clears the cached
  ''' data and the applied flag, then refreshes.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      StocktakeAssetGrid_DATA.CacheItem = Nothing
      _cfg.SpawnParameters = New SpawnParameters
      .StocktakeStockLocationNameFilterTextBox.Value = Nothing
      .IsRecentFilterCheckBox.IsChecked = False
      .IsCurrentUserFilterCheckBox.IsChecked = False
      _cfg.IsFilterButtonClicked =False
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Collapses the filter panel, then moves focus to the first control in the content panel.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
  End Sub

  ''' <summary>
  ''' Expands the filter panel and moves focus to its first filter.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' Any change to a filter enables the Filter button only when the DataBinder reports the filters
  ''' as valid. It also clears the cached grid data and, once the screen is initialised, hides the
  ''' content until the filters are applied again. The two checkbox handlers below follow the same
  ''' steps.
  ''' </summary>
  Public Sub StocktakeStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
        End If
        StocktakeAssetGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        ' Because the cache was just cleared, the snapshot has HasInvalidGrid set, so RefreshState
        ' disables the add and complete buttons.
        Me.RefreshState()
      End With
    Catch dex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the name filter handler, triggered by the recent checkbox.
  ''' </summary>
  Public Sub IsRecentFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
        End If
        StocktakeAssetGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        Me.RefreshState()
      End With
    Catch dex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the name filter handler, triggered by the current-user checkbox.
  ''' </summary>
  Public Sub IsCurrentUserFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
        End If
        StocktakeAssetGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        Me.RefreshState()
      End With
    Catch dex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Looks up whether the selected stocktake stock location is complete by reading the ISCOMPLETE
  ''' value from the simple list. When no ID is set, the flag is False. This flag is the last input
  ''' to GetState, and when it is true RefreshState disables the add and complete buttons.
  ''' </summary>
  Public Sub StocktakeStockLocationID_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If .StocktakeStockLocationID.HasValue Then
          .StocktakeStockLocationID_IsComplete = Common.Helpers.APSV.DataLayer.StocktakeStockLocation_SimpleList.Get(.StocktakeStockLocationID, Nothing, False, False, False).GetSingleValue(Of System.Boolean)(Common.DAL.Silos.StocktakeStockLocation_SimpleList.Fields.ISCOMPLETE, True)
        Else
          .StocktakeStockLocationID_IsComplete = False
        End If
      End With


    Catch dex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub


  #End Region

  #Region "State logic"

  ''' <summary>
  ''' Builds the State snapshot. The grid counts as invalid while its cached data is empty. The
  ''' True-matched flags and the False-matched Not flags are computed separately rather than by
  ''' negating one another.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(StocktakeAssetGrid_DATA.CacheItem Is Nothing, Common.Helpers.GeneralHelpers.ExactMatch(.IsCancelled, True), Common.Helpers.GeneralHelpers.ExactMatch(.IsComplete, True), Common.Helpers.GeneralHelpers.ExactMatch(.IsDispatchPalletAssetWithReSort, False), Common.Helpers.GeneralHelpers.ExactMatch(.IsStockCageAssetWithoutReSort, False), Common.Helpers.GeneralHelpers.ExactMatch(.IsStockCageAssetWithoutReSort, True), Common.Helpers.GeneralHelpers.ExactMatch(.StocktakeStockLocationID_IsComplete, True))
    End With
  End Function

  ''' <summary>
  ''' Stores a new snapshot and recomputes the tab and the two action buttons. Each button is
  ''' disabled when any one of four conditions holds: the grid is invalid, the stocktake is
  ''' cancelled, it is complete, or the stock location is complete.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        _currentState = GetState()

        ' The tab is reset and then applied without any state condition between the two steps.
        .StocktakeAssetTab.ControlPermissions.ResetState
        .AddStocktakeAssetButton.ControlPermissions.ResetState
        .EditStocktakeStockLocation_StockCageCompleteButton.ControlPermissions.ResetState()
        If CurrentState.HasInvalidGrid Then .AddStocktakeAssetButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
        If CurrentState.IsCancelled Then .AddStocktakeAssetButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
        If CurrentState.IsComplete Then .AddStocktakeAssetButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
        If CurrentState.StocktakeStockLocationID_IsComplete Then .AddStocktakeAssetButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled

        If CurrentState.HasInvalidGrid Then .EditStocktakeStockLocation_StockCageCompleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
        If CurrentState.IsCancelled Then .EditStocktakeStockLocation_StockCageCompleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
        If CurrentState.IsComplete Then .EditStocktakeStockLocation_StockCageCompleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
        If CurrentState.StocktakeStockLocationID_IsComplete Then .EditStocktakeStockLocation_StockCageCompleteButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled

        .AddStocktakeAssetButton.ControlPermissions.ApplyPermissionType
        .EditStocktakeStockLocation_StockCageCompleteButton.ControlPermissions.ApplyPermissionType()
        .StocktakeAssetTab.ControlPermissions.ApplyPermissionType
      End With

    Catch dex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub


  #End Region

End Class
End Namespace
