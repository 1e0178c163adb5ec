' Drives the stocktake item details screen: it reacts to filter changes, toolbar and grid buttons
' and keyboard shortcuts, and it decides which controls are enabled, view-only or disabled. Filter
' handlers clear the grid cache, hide stale results and call RefreshState, which builds a State
' snapshot through GetState and applies state rules to the toolbar buttons. Grid edits go through
' StocktakeItemGrid_GridChanged into StocktakeItem_RefreshControlPermissions, which locks the rest
' of the application while unsaved changes exist and enables save or cancel. Save and cancel then
' rebind through the configuration's Refresh or close the screen, and most event handlers route
' any exception into the configuration's abort-and-close path.
#Region " Imports "

Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base

#End Region

Namespace StocktakeItem.Details

  ''' <summary>
  ''' Holds no data of its own beyond the configuration and the last state snapshot; every control,
  ''' the data binder and the custom hooks are reached through _cfg, so an instance is tied to one
  ''' screen configuration.
  ''' </summary>
  Public Class BusinessLogic

#Region " Private Variables "

    ''' <summary>
    ''' Screen configuration shared with the rest of the screen; supplies Fields, DataBinder,
    ''' CustomMethods, the abort flags and Refresh.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only assigned inside RefreshState, so it reflects the filters and stocktake ID as they stood
    ''' at the most recent RefreshState call.
    ''' </summary>
    Private _currentState As State

#End Region

#Region " Constructors and Destructors "

    ''' <summary>
    ''' The configuration must be supplied here because every handler below dereferences _cfg
    ''' without a null check.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

      _cfg = config

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Exposes the snapshot taken by the last RefreshState call rather than computing a fresh one;
    ''' call RefreshState first if filters may have changed.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

#Region " Button Methods "

    ''' <summary>
    ''' Opens the stocktake item editor pre-filled from the current filter values: the parent
    ''' handling unit name text, the screen's stocktake ID and the selected stock location.
    ''' </summary>
    Public Sub ADDSTOCKTAKEITEMBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      ' Cached locally so the spawn parameter initialiser below stays readable.
      Dim f As Fields = _cfg.Fields

      App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.StocktakeItem.Editor.Configuration), New Editor.SpawnParameters With
                                                                                              {.ParentHandlingUnitStockLocationName = CStr(f.ParentHandlingUnitStockLocationNameFilterTextBox.Value),
                                                                                               .StocktakeID = f.StocktakeID,
                                                                                               .StocktakeStockLocationID = f.StocktakeStockLocationIDFilterComboBox.SelectedValue})

      ' Rebinds only when the data binder reports no pending edits after the dialog returns, so
      ' unsaved grid changes on this screen are not thrown away by the refresh.
      If Not _cfg.DataBinder.IsDirty Then
        _cfg.Refresh() 'rebind (if saved successfully)
      End If

    End Sub

    ''' <summary>
    ''' Opens the stock-location-complete editor for the location chosen in the filter combo box,
    ''' then passes the dialog's fields to a custom post-navigation hook.
    ''' </summary>
    Public Sub EDITSTOCKTAKESTOCKLOCATION_STOCKLOCATIONCOMPLETEBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim f As Fields = _cfg.Fields

      Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.Configuration), New GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.SpawnParameters With
                                                                                                                                                                                               {.StocktakeStockLocationID = f.StocktakeStockLocationIDFilterComboBox.SelectedValue})

      ' Any result other than Cancel runs the hook; its returned result is stored on the
      ' configuration so other code can read it, and a user message is shown only when it has one.
      If result.Result <> DialogResult.Cancel Then

        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.EDITSTOCKTAKESTOCKLOCATION_STOCKLOCATIONCOMPLETEBUTTON_PostNav(sender, e, result.Fields)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        Catch ex As Exception
          ' A failing custom hook is logged and the handler returns at once, so the cancel check
          ' below is skipped.
          MainForm.LogCustomMethodException(ex)
          Exit Sub
        End Try

      End If

      ' After a cancelled dialog, focus goes back to the first filter control.
      If result.Result = DialogResult.Cancel Then
        _cfg.SelectFirstFilter()
      End If

    End Sub

#End Region

#Region " Event Methods "

    ''' <summary>
    ''' Maps keyboard shortcuts onto screen actions; the Alt combinations call the same click
    ''' handlers as the buttons, passing Nothing for sender and args.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

      ' Same error pattern as the other handlers: a ScreenDataException carries its parameter text
      ' and user message into SetAbortAndClose, any other exception is passed on its own, and the
      ' Finally raises the critical-error screen whenever the abort flag is set.
      Try

        With _cfg


          ' F12 and F11 only move focus to the save or cancel button; they do not trigger the
          ' action.
          If e.KeyCode = System.Windows.Forms.Keys.F12 Then
            If .Fields.Tabs.SelectedTab = "StocktakeItem" Then
              _cfg.Fields.StocktakeItemSaveButton.Select()
            End If
          ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then
            ' Alt+S saves only when the save button's current permission is Enabled and the
            ' StocktakeItem tab is selected, matching the guard inside
            ' StocktakeItemSaveButton_Click.
            If .Fields.StocktakeItemSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
              .Fields.Tabs.SelectedTab = "StocktakeItem" Then
              _cfg.Fields.StocktakeItemSaveButton.Select()
              .BusinessLogic.StocktakeItemSaveButton_Click(Nothing, Nothing)
            End If

          ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
            If .Fields.Tabs.SelectedTab = "StocktakeItem" Then
              _cfg.Fields.StocktakeItemCancelButton.Select()
            End If
          ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
            ' Alt+C cancels under the same two conditions, using the cancel button's permission.
            If .Fields.StocktakeItemCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
              .Fields.Tabs.SelectedTab = "StocktakeItem" Then
              _cfg.Fields.StocktakeItemCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

          ElseIf e.KeyCode = System.Windows.Forms.Keys.F4 Then

            ' A zero-width expanded filter column means the filter panel is collapsed, so F4
            ' highlights the expand button; otherwise it highlights the collapse button.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If

          ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.F Then
            ' Alt+F and Alt+L run filter or clear only when the matching button is currently
            ' enabled, so the shortcuts cannot bypass a disabled button.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.FilterPanelFilterButton.Select()
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If

          ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.L Then
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If

          End If

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Initialises the grid on first use, reapplies grid state rules, then rebinds the data when
    ''' needed.
    ''' </summary>
    Public Sub RefreshGrids_StocktakeItemTab(ByVal sender As Object, ByVal e As System.EventArgs)

      'this populates the grid with ALL data relating to the screen, (there is no need for further grid building events)
      'NOTE: Context is BEFORE the screen is fully initialised, so always perform a check for restricting the resultset (context) when the screen is ALREADY initialised

      If Not _cfg.Fields.StocktakeItemGrid.IsInitialised Then
        ' Initialise runs once per grid; later calls skip it because IsInitialised stays true.
        _cfg.Fields.StocktakeItemGrid.Initialise()
      End If
      ' State permissions are applied before the rebind check so a completed stock location
      ' already makes the grid view-only when its data arrives.
      _cfg.BusinessLogic.RefreshState_StocktakeItemGrid()

      ' Rebinds when the screen is still initialising, when the grid holds edits, or when the
      ' cached grid data is no longer valid; otherwise the existing rows are kept.
      If Not _cfg.IsInitialised OrElse _cfg.Fields.StocktakeItemGrid.IsDirty OrElse Not StocktakeItemGrid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_StocktakeItemGrid()
        ' A successful rebind marks the grid's dependency permission as Enabled.
        _cfg.Fields.StocktakeItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      End If

    End Sub

    ''' <summary>
    ''' Sets grid-level permissions from the current filter: a stock location flagged complete makes
    ''' the grid view-only and disables its add and delete column buttons.
    ''' </summary>
    Public Sub RefreshState_StocktakeItemGrid()

      Try

        With _cfg.Fields

          ' Takes a fresh snapshot instead of reading _currentState, so this works even if
          ' RefreshState has not yet run.
          Dim gridState As State = GetState()

          ' Resetting first clears any earlier view-only or disabled setting, so picking an
          ' incomplete location after a complete one re-enables the grid and buttons.
          .StocktakeItemGrid.ControlPermissions.ResetState()
          Fields.StocktakeItemGrid_Columns.AddStocktakeItemButton.ControlPermissions.ResetState()
          Fields.StocktakeItemGrid_Columns.DeleteButton.ControlPermissions.ResetState()

          ' The same IsComplete condition drives three separate rules, one for each control it
          ' restricts.
          If gridState.StocktakeStockLocationIDFilter_IsComplete _
            Then
            .StocktakeItemGrid.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
          End If

          If gridState.StocktakeStockLocationIDFilter_IsComplete _
            Then
            Fields.StocktakeItemGrid_Columns.AddStocktakeItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If

          If gridState.StocktakeStockLocationIDFilter_IsComplete _
            Then
            Fields.StocktakeItemGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If

          ' Only the two column buttons are applied here; the grid's own state permission set
          ' above is applied wherever the grid's permissions are next applied.
          Fields.StocktakeItemGrid_Columns.AddStocktakeItemButton.ControlPermissions.ApplyPermissionType()
          Fields.StocktakeItemGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Called after any cell change and after a delete-button toggle.
    ''' </summary>
    Public Sub StocktakeItemGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)

      ' A null row, such as a change with no current row, skips validation but still refreshes
      ' permissions.
      If row IsNot Nothing Then
        'set valid status when a grid cell is changed
        row.Value(Fields.StocktakeItemGrid_Columns.COLUMN_ISVALID) = StocktakeItemGrid_RowIsValid(row)
      End If
      'refresh control permissions
      StocktakeItem_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.StocktakeItemGrid.Name)

    End Sub

    ''' <summary>
    ''' Dispatches grid button clicks by button name; names not listed fall through and do nothing.
    ''' </summary>
    Public Sub StocktakeItemGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

      With _cfg.Fields

        Select Case buttonName

          ' Adds an item under the clicked row's stock location, using that row's stocktake and
          ' stocktake stock location IDs.
          Case "STOCKTAKEITEMGRID_ADDSTOCKTAKEITEMBUTTON"

            ' Rows with no composite ID have not been saved yet, so there is nothing to add under
            ' and the click is ignored.
            If row.Value(Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID) Is Nothing Then
              Exit Sub
            End If

            App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.StocktakeItem.Editor.Configuration), New Editor.SpawnParameters With
                                                                                              {.ParentHandlingUnitStockLocationName = CStr(row.Value(Fields.StocktakeItemGrid_Columns.StockLocationName)),
                                                                                               .StocktakeID = row.Value(Fields.StocktakeItemGrid_Columns.StocktakeID),
                                                                                               .StocktakeStockLocationID = row.Value(Fields.StocktakeItemGrid_Columns.StocktakeStockLocationID)})

            ' Always rebinds after the editor closes, whether or not it saved anything.
            _cfg.Refresh()
          ' Opens the detail screen for the row's container; each type flag is checked separately
          ' and each uses its own stock location ID column.
          Case "STOCKTAKEITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON"

            If row.Value(Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID) Is Nothing Then
              Exit Sub
            End If

            ' CBool is applied to the raw cell value for each flag.
            If CBool(row.Value(Fields.StocktakeItemGrid_Columns.IsHandlingUnit)) Then
              App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_HandlingUnit.Details.Configuration),
                                      New GALROREN.Main.Screens.StockLocation_HandlingUnit.Details.SpawnParameters With
                                      {.StockLocationID = row.Value(Fields.StocktakeItemGrid_Columns.HandlingUnitStockLocationID)},
                                      False)
            End If
            If CBool(row.Value(Fields.StocktakeItemGrid_Columns.IsStockCage)) Then
              App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_StockCage.Details.Configuration),
                                      New GALROREN.Main.Screens.StockLocation_StockCage.Details.SpawnParameters With
                                      {.StockLocationID = row.Value(Fields.StocktakeItemGrid_Columns.StockCageStockLocationID)},
                                      False)
            End If
            If CBool(row.Value(Fields.StocktakeItemGrid_Columns.IsDispatchPallet)) Then
              App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.Configuration),
                                      New GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.SpawnParameters With
                                      {.StockLocationID = row.Value(Fields.StocktakeItemGrid_Columns.DispatchPalletStockLocationID)},
                                      False)
            End If

          ' Removes unsaved rows outright and toggles a deleted flag on rows that already exist in
          ' the database.
          Case "STOCKTAKEITEMGRID_DELETEBUTTON"

            ' A row that was not added in this session yet has no composite ID cannot be matched
            ' to a database record, so it is refused with a message.
            If Not .StocktakeItemGrid.CurrentRow(False).IsAdded AndAlso .StocktakeItemGrid.CurrentRow(False).Value(Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID) Is Nothing Then
              MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
              Exit Sub
            End If

            ' Both Nothing and DBNull mean the row was never saved; such a row is simply removed
            ' from the grid.
            If .StocktakeItemGrid.CurrentRow(False).Value(Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID) Is Nothing OrElse
                    .StocktakeItemGrid.CurrentRow(False).Value(Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID) Is DBNull.Value Then
              .StocktakeItemGrid.DeleteCurrentRow()
            Else
              ' Flipping the flag lets a second click on the same row undo the pending delete
              ' before saving.
              .StocktakeItemGrid.CurrentRow(False).Value(Fields.StocktakeItemGrid_Columns.COLUMN_ISDELETED) = Not .StocktakeItemGrid.CurrentRow(False).Value(Fields.StocktakeItemGrid_Columns.COLUMN_ISDELETED)
            End If
            .StocktakeItemGrid.RepaintCurrentRow()
            ' Marking the grid dirty and raising GridChanged makes
            ' StocktakeItem_RefreshControlPermissions enable save and lock other windows.
            .StocktakeItemGrid.IsDirty = True
            StocktakeItemGrid_GridChanged(.StocktakeItemGrid, .StocktakeItemGrid.CurrentRow(False))

        End Select

      End With

    End Sub

    ''' <summary>
    ''' Shows a row's save error when its error button column is clicked; rows without the error
    ''' flag ignore the click.
    ''' </summary>
    Friend Sub StocktakeItemGrid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

      With _cfg.Fields

        If column.Equals(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORFLAG)) Then
          ' An empty error text falls back to a generic message rather than an empty box.
          If row.Value(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT)))
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If

      End With

    End Sub

    ''' <summary>
    ''' Double-clicking a row runs the edit button's action on that row, so it follows the same
    ''' rules for which detail screen opens.
    ''' </summary>
    Friend Sub StocktakeItemGrid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

      With _cfg.Fields

        ' Gated on the edit button's current permission, its data-action and modal settings, and
        ' the row's IsNotDeliveryPallet value.
        If (Fields.StocktakeItemGrid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
            Fields.StocktakeItemGrid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.CurrentPermissionType = PermissionType.ViewOnly _
            AndAlso (Not Fields.StocktakeItemGrid_Columns.EditStockLocation_HandlingUnitButton.IsDataAction) _
            AndAlso (Not Fields.StocktakeItemGrid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.IsModal)) _
            AndAlso CType(row.Value(Fields.StocktakeItemGrid_Columns.IsNotDeliveryPallet), Boolean) Then
          StocktakeItemGrid_ButtonClick(sender, "STOCKTAKEITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON", row)
        End If

      End With

    End Sub

    ''' <summary>
    ''' Clearing the cache before Refresh forces the grid data to be fetched again with the current
    ''' filters.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      With _cfg.Fields

        StocktakeItemGrid_DATA.CacheItem = Nothing
        ' The flag tells the configuration that results were explicitly requested; the filter
        ' change handlers reset it to false.
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()

      End With

    End Sub

    ''' <summary>
    ''' Returns every filter to its empty state and rebinds; the spawn parameters are replaced too,
    ''' so values passed in when the screen opened no longer apply.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        StocktakeItemGrid_DATA.CacheItem = Nothing

        _cfg.SpawnParameters = New SpawnParameters()
        ' Setting the controls may raise their change handlers, which also clear the cache and
        ' refresh state.
        .StocktakeStockLocationIDFilterComboBox.SelectedValue = Nothing
        .ParentHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
        .IsRecentFilterCheckBox.IsChecked = False
        .IsCurrentUserFilterCheckBox.IsChecked = False
        .IsAllPendingFilterCheckBox.IsChecked = False
        .IsAllNotPendingFilterCheckBox.IsChecked = False
        _cfg.IsFilterButtonClicked = False

        _cfg.Refresh()

      End With

    End Sub

    ''' <summary>
    ''' After collapsing, focus moves to the first control inside the content panel so keyboard
    ''' users land on the results.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

    End Sub

    ''' <summary>
    ''' After expanding, focus moves to the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Each filter change handler follows the same steps: set the filter button from filter
    ''' validity, clear the grid cache, hide the content panel once the screen is initialised, then
    ''' call RefreshState.
    ''' </summary>
    Public Sub StocktakeStockLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          'set validation status and permissions appropriately when filter(s) change
          If _cfg.DataBinder.Filters_IsValid Then
            ' ModalPermissionType is used here, so this setting is overwritten when
            ' StocktakeItem_RefreshControlPermissions next changes modality.
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If
          ' Only this combo box feeds FilterAutoPopulateHelper; the text box and check boxes below
          ' do not.
          FilterAutoPopulateHelper.StocktakeStockLocationID = .StocktakeStockLocationIDFilterComboBox.SelectedValue

          'clear the cache
          StocktakeItemGrid_DATA.CacheItem = Nothing

          'clear any existing data
          If _cfg.IsInitialised Then
            ' Hiding the content and clearing the clicked flag stop the grid showing rows that no
            ' longer match the filters until Filter is pressed again.
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If


          ' RefreshState reads the newly selected location, so the add and complete buttons update
          ' immediately.
          RefreshState()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same steps as the combo box handler, without updating FilterAutoPopulateHelper.
    ''' </summary>
    Public Sub ParentHandlingUnitStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          'set validation status and permissions appropriately when filter(s) change
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          'clear the cache
          StocktakeItemGrid_DATA.CacheItem = Nothing

          'clear any existing data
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
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same steps as the other filter handlers for the recent-items check box.
    ''' </summary>
    Public Sub IsRecentFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          'set validation status and permissions appropriately when filter(s) change
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          'clear the cache
          StocktakeItemGrid_DATA.CacheItem = Nothing

          'clear any existing data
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
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same steps as the other filter handlers for the current-user check box.
    ''' </summary>
    Public Sub IsCurrentUserFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          'set validation status and permissions appropriately when filter(s) change
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          'clear the cache
          StocktakeItemGrid_DATA.CacheItem = Nothing

          'clear any existing data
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
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same steps as the other filter handlers, and also keeps the two pending check boxes mutually
    ''' exclusive.
    ''' </summary>
    Public Sub IsAllPendingFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          'set validation status and permissions appropriately when filter(s) change
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          '1 filter on select behaviour
          If .IsAllPendingFilterCheckBox.IsChecked Then
            ' Checking pending unchecks not-pending; unchecking pending leaves the other box as it
            ' is, so both may end up unchecked but never both checked by these handlers.
            .IsAllNotPendingFilterCheckBox.IsChecked = False
          End If

          'clear the cache
          StocktakeItemGrid_DATA.CacheItem = Nothing

          'clear any existing data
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
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Mirror of the pending handler with the roles of the two check boxes swapped.
    ''' </summary>
    Public Sub IsAllNotPendingFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          'set validation status and permissions appropriately when filter(s) change
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          '1 filter on select behaviour
          If .IsAllNotPendingFilterCheckBox.IsChecked Then
            ' Checking not-pending unchecks pending, so both check boxes are never left checked by
            ' these handlers.
            .IsAllPendingFilterCheckBox.IsChecked = False
          End If

          'clear the cache
          StocktakeItemGrid_DATA.CacheItem = Nothing

          'clear any existing data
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
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#End Region

#Region " Rule Methods "


    ''' <summary>
    ''' Recomputes dirty and valid status and sets modality across the whole application, then sets
    ''' the save and cancel buttons.
    ''' </summary>
    Public Sub StocktakeItem_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

      'set state variables and associated permissions based on current screen state/data status
      'userInteractionType: Indicates the nature of the data-state change
      'gridName      : Optional parameter to specify which grid's control permissions should be applied

      Static _IncompleteData As Boolean

      ' The Static variable keeps the last dirty status between calls, so the modality block below
      ' runs only on a transition; for example the first edit turns True against a stored False
      ' and locks menus and other windows, while later edits skip that block.
      With _cfg.Fields

        ' The screen counts as dirty if either the data binder or the grid reports changes.
        Dim dataIsDirty As Boolean = _cfg.DataBinder.IsDirty
        If _cfg.Fields.StocktakeItemGrid.IsDirty Then
          dataIsDirty = True
        End If

        Dim dataIsValid As Boolean = True
        If Not StocktakeItemGrid_IsValid() Then
          dataIsValid = False
        End If

        'REQUIRED FIELDS GLOBAL VALID/INVALID PERMISSIONS
        'apply to container only (individual fields depend on it)
        'Required fields global validation status has been changed
        If dataIsDirty <> _IncompleteData Then
          _IncompleteData = dataIsDirty

          'modality permissions 
          App.MainForm.IsModal = dataIsDirty

          Dim nonActiveWindowsPermission As PermissionType
          Dim nonModalWindowsPermission As PermissionType
          ' While dirty, other windows, menus and filters become view-only and action buttons
          ' become disabled; when clean, both are Enabled again.
          If dataIsDirty Then
            nonActiveWindowsPermission = PermissionType.ViewOnly
            nonModalWindowsPermission = PermissionType.Disabled
          Else
            nonActiveWindowsPermission = PermissionType.Enabled
            nonModalWindowsPermission = PermissionType.Enabled
          End If

          App.MainForm.SetNonActiveWindows(nonActiveWindowsPermission)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission

          'grid or header filters
          'disable filters otherwise
          .StocktakeStockLocationIDFilterComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission
          .ParentHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission
          .IsRecentFilterCheckBox.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission
          .IsCurrentUserFilterCheckBox.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission
          .IsAllPendingFilterCheckBox.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission
          .IsAllNotPendingFilterCheckBox.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission

          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = nonModalWindowsPermission


          .FilterPanelClearButton.ControlPermissions.ModalPermissionType = nonModalWindowsPermission


          .AddStocktakeItemButton.ControlPermissions.ModalPermissionType = nonModalWindowsPermission

          'container button
          .EditStocktakeStockLocation_StockLocationCompleteButton.ControlPermissions.ModalPermissionType = nonModalWindowsPermission

          'StocktakeItemGrid

          Select Case userInteractionType

            ' GridChanged leaves the grid's own modal permission alone so an edit in progress is
            ' not interrupted; only enter and leave change it.
            Case RalnoRo.WinForms.Constants.UserInteractionType.GridChanged
              'DO NOT refresh grid permissions

            Case RalnoRo.WinForms.Constants.UserInteractionType.EnterFromGrid
              .StocktakeItemGrid.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission

            Case RalnoRo.WinForms.Constants.UserInteractionType.LeaveGrid
              .StocktakeItemGrid.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission

          End Select

          ' The grid's column buttons follow the non-active setting, so they become view-only
          ' while dirty.
          Fields.StocktakeItemGrid_Columns.AddStocktakeItemButton.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission
          Fields.StocktakeItemGrid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.ModalPermissionType = nonActiveWindowsPermission
        End If

        'DATA SAVE CONTROLS
        If dataIsDirty AndAlso dataIsValid Then
          .StocktakeItemSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .StocktakeItemSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        'CancelButton
        If dataIsDirty OrElse Not .StocktakeID.HasValue Then
          .StocktakeItemCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .StocktakeItemCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        'screen control permissions
        .StocktakeItemGrid.ApplyPermissionType()


      End With

    End Sub

    ''' <summary>
    ''' Returns true when the grid is disabled or has no data, false when any row is flagged
    ''' invalid, and otherwise the current row's validity if the grid is dirty.
    ''' </summary>
    Public Function StocktakeItemGrid_IsValid() As Boolean

      With _cfg.Fields

        'in disabled context, always true
        If (.StocktakeItemGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled) OrElse (.StocktakeItemGrid.Data Is Nothing) Then
          Return True
        End If

        ' Scans the ISVALID column of the bound table; one row with false is enough to make the
        ' grid invalid.
        Dim hasInvalidRows As Boolean = .StocktakeItemGrid.Data.AsEnumerable().Any(Function(row As DataRow) (Not row.Field(Of Boolean?)(Fields.StocktakeItemGrid_Columns.COLUMN_ISVALID.ColumnName)).Value)

        ' With no flagged rows, a dirty grid defers to the current row, which may have been edited
        ' without its flag being updated yet.
        If Not hasInvalidRows AndAlso .StocktakeItemGrid.IsDirty Then
          Return StocktakeItemGrid_RowIsValid(.StocktakeItemGrid.CurrentRow(True))
        End If

        Return Not hasInvalidRows

      End With

    End Function

    ''' <summary>
    ''' A missing row is treated as invalid.
    ''' </summary>
    Public Function StocktakeItemGrid_RowIsValid(ByVal row As GridRow) As Boolean

      With _cfg.Fields

        If row Is Nothing Then
          Return False
        End If

        Dim rowIsValid As Boolean = CType(row.ValidationValue(Fields.StocktakeItemGrid_Columns.COLUMN_ISDELETED), Boolean)
        Return True
      End With

    End Function


#End Region

#Region " State "

    ''' <summary>
    ''' Gets the current screen state.
    ''' </summary>
    ''' <returns></returns>
    Protected Function GetState() As State

      With _cfg.Fields

        ' The first argument is true when no stocktake ID is set and the second when one is, so
        ' exactly one of them holds.
        Return New State(Not .StocktakeID.HasValue,
                         .StocktakeID.HasValue,
                         StocktakeItemGrid_DATA.CacheItem Is Nothing,
                         Not .StocktakeStockLocationIDFilterComboBox.SelectedValue.HasValue,
                         .StocktakeStockLocationIDFilterComboBox.SelectedValue.HasValue AndAlso
                         GeneralHelpers.ExactMatch(.StocktakeStockLocationIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(StocktakeStockLocation_SimpleList.Fields.ISCOMPLETE), True))

      End With

    End Function

    ''' <summary>
    ''' Snapshots the state and applies state rules to the tab and to the add and complete toolbar
    ''' buttons.
    ''' </summary>
    Public Sub RefreshState()

      Try

        With _cfg.Fields

          ' Stored so CurrentState and later callers see the same snapshot these rules were
          ' applied from.
          _currentState = GetState()

          'get current state
          'record current / changed data state
          'get available screen actions (based on state) and permissions for entities

          .StocktakeItemTab.ControlPermissions.ResetState()

          'state transitions

          'AddStocktakeItemButton   					Add Stocktake Item
          .AddStocktakeItemButton.ControlPermissions.ResetState()
          'EditStocktakeStockLocation_StockLocationCompleteButton   					Edit Stocktake Stock Location
          .EditStocktakeStockLocation_StockLocationCompleteButton.ControlPermissions.ResetState()


          '*AddStocktakeItemButton
          '*EditStocktakeStockLocation_StockLocationCompleteButton
          '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
          'FROM STATE RULES (state defined by constants in 'State' class)
          'Screen Mode       : All
          'State Spec        : Add
          '                   HasNoStocktakeStockLocationIDFilter
          '                   StocktakeStockLocationIDFilter_IsComplete
          'PermissionType    : Disabled
          '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
          If _currentState.Add _
            Then
            .AddStocktakeItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If

          If _currentState.HasNoStocktakeStockLocationIDFilter _
            Then
            .AddStocktakeItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If

          If _currentState.StocktakeStockLocationIDFilter_IsComplete _
            Then
            .AddStocktakeItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If

          '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
          'FROM STATE RULES (state defined by constants in 'State' class)
          'Screen Mode       : All
          'State Spec        : Add
          '                   HasInvalidGrid
          '                   HasNoStocktakeStockLocationIDFilter
          '                   StocktakeStockLocationIDFilter_IsComplete
          'PermissionType    : Disabled
          '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
          If _currentState.Add _
            Then
            .EditStocktakeStockLocation_StockLocationCompleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If

          If _currentState.HasInvalidGrid _
            Then
            .EditStocktakeStockLocation_StockLocationCompleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If

          If _currentState.HasNoStocktakeStockLocationIDFilter _
            Then
            .EditStocktakeStockLocation_StockLocationCompleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If

          If _currentState.StocktakeStockLocationIDFilter_IsComplete _
            Then
            .EditStocktakeStockLocation_StockLocationCompleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If


          'CONTAINER CONTROL PERMISSIONS

          .AddStocktakeItemButton.ControlPermissions.ApplyPermissionType()
          .EditStocktakeStockLocation_StockLocationCompleteButton.ControlPermissions.ApplyPermissionType()

          .StocktakeItemTab.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#End Region

    ''' <summary>
    ''' Saves the grid when the save button is enabled, then rebinds fully on success or rebinds
    ''' only the grid and reports errors on partial failure.
    ''' </summary>
    Public Sub StocktakeItemSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim noError As Boolean = True
      Dim noSaveError As Boolean = True

      With _cfg.Fields
        ' The permission check also covers calls from the Alt+S shortcut, which pass Nothing for
        ' sender and args.
        If .StocktakeItemSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

          If noError Then

            'save grid
            'Save to the database.
            'either exceptions are thrown (data rollback has been done)
            'or commit has been done successfully
            If noSaveError Then
              ' StocktakeItemGrid_Save reports success as a Boolean; failed records are recorded
              ' on the grid for the error message below.
              noSaveError = _cfg.DataBinder.StocktakeItemGrid_Save()
            End If

            If .StocktakeItemGrid.IsPartialSuccess Then
              'hide progress bar as screen has not completely saved
              'close dialog with partially saved data
            End If

            If .StocktakeItemGrid.HasError Then
              ' For example, with ErrorCount 2 the message begins "2 record(s) could not be
              ' saved".
              .StocktakeItemGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .StocktakeItemGrid.ErrorCount)
            Else
              .StocktakeItemGrid.SaveErrorMessage = Nothing
            End If

          End If

          'Rebind when fully successful
          If noError And noSaveError Then
            ' A full Refresh after success rebinds the whole screen, clearing the dirty state.
            _cfg.Refresh()
          ElseIf noError Then
            'rebind just grid when data has been partially successful
            _cfg.DataBinder.Refresh_StocktakeItemGrid()

            ' The grid-only rebind keeps failed rows visible with their error icons, and the
            ' message is shown once.
            If .StocktakeItemGrid.HasError Then
              MessageBoxHelper.ShowOK(.StocktakeItemGrid.SaveErrorMessage)
            End If
          End If

        End If
      End With

    End Sub

    ''' <summary>
    ''' Without a stocktake ID, cancel clears the dirty flag, releases modality and closes the
    ''' screen; with one, it resets the grid's counts and rebinds.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      'Cancel back to previous state data
      'No parameters set - close screen
      'Parameters set - reset and rebind

      With _cfg.Fields
        If Not .StocktakeID.HasValue Then
          'no parameters set
          _cfg.DataBinder.IsDirty = False
          ' LeaveGrid also resets the grid's modal permission, which GridChanged would leave
          ' untouched.
          StocktakeItem_RefreshControlPermissions(UserInteractionType.LeaveGrid) 'use leaving grid because it completely switches for this) 
          ' The dirty flag and modality are cleared first so other windows are unlocked when this
          ' screen closes.
          MainForm.CloseScreen(_cfg)

        Else
          'parameters set 
          .StocktakeItemGrid.ResetCounts()
          ' Refresh reloads the saved data, so unsaved edits are discarded.
          _cfg.Refresh()

        End If
      End With

    End Sub

    ''' <summary>
    ''' When focus leaves the grid, a new row that fails row validation is discarded so no partial
    ''' row is left behind.
    ''' </summary>
    Friend Sub StocktakeItemGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        ' CurrentRow is checked for Nothing first because the grid may have no current row.
        If .StocktakeItemGrid.CurrentRow(False) IsNot Nothing AndAlso .StocktakeItemGrid.CurrentRow(False).IsNewRow AndAlso Not StocktakeItemGrid_RowIsValid(.StocktakeItemGrid.CurrentRow(False)) Then
          .StocktakeItemGrid.DeleteCurrentRow()
        End If


      End With

    End Sub

  End Class

End Namespace
