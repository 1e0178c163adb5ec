' Handles the events of a dispatch-pallet stock location details screen: button clicks, grid row
' actions, keyboard shortcuts, field edits and tab changes, all working through the shared
' Configuration held in _cfg. Field edits set the data binder dirty and call
' Main_RefreshControlPermissions, which ties the main form, its menus and the non-Main tabs to
' that dirty flag. RefreshState builds a State snapshot from the bound fields and hides or
' disables controls from it. Grid refresh methods initialise each grid on first use and rebind it
' only when the screen is uninitialised, the grid is dirty or its data is invalid. Database
' actions run APSV.DataLayer procedures, report failures in a message box and then refresh the
' screen, while handlers that can fail pass exceptions to SetAbortAndClose and call
' ScreenCriticalError once that flag is set.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StockLocation_DispatchPallet.Details
    ''' <summary>
    ''' Event and permission logic for one screen instance; it keeps no data of its own beyond the
    ''' configuration and the last computed State, and everything else is read from or written to
    ''' _cfg.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Screen configuration given to the constructor; every handler reads fields, the data
        ''' binder, custom methods and abort flags through it, and reaches this class's own methods
        ''' again through _cfg.BusinessLogic.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last snapshot computed by RefreshState, which writes the auto-property's backing field
        ''' _currentState; it holds its default value until RefreshState has run once past its
        ''' filter-refresh guard.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
        ''' <summary>
        ''' Switching tabs triggers a full refresh of the configuration.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            _cfg.Refresh()
        End Sub
        ''' <summary>
        ''' Opens the stock location move editor as a dialog for the current StockLocationID. After
        ''' the call returns, the screen is refreshed only when the binder has no unsaved edits, so
        ''' pending changes are not reloaded over.
        ''' </summary>
        Public Sub MAIN_EDITSTOCKLOCATION_MOVEBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.StockLocation_Move.Editor.Configuration),
                           New GALROREN.Main.Screens.StockLocation_Move.Editor.SpawnParameters() With {.StockLocationID = _cfg.Fields.StockLocationID})
                If Not _cfg.DataBinder.IsDirty Then
                    _cfg.Refresh()
                End If
            End With
        End Sub
        ''' <summary>
        ''' Opens the dispatch load details screen for whatever load is currently selected in the
        ''' combo box.
        ''' </summary>
        Public Sub MAIN_EDITDISPATCHLOADBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchLoad.Details.Configuration), New GALROREN.Main.Screens.DispatchLoad.Details.SpawnParameters() With {.DispatchLoadID = _cfg.Fields.DispatchLoadIDComboBox.SelectedValue})
            End With
        End Sub
        ''' <summary>
        ''' Label printing is delegated entirely to the custom method; its result is kept on the
        ''' configuration and its message, if any, is shown. Exceptions are only logged, so a
        ''' failing print shows the user no message from this handler.
        ''' </summary>
        Public Sub PrintLabelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.PrintLabelButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                End Try
            End With
        End Sub
        ''' <summary>
        ''' Chooses between closing and reopening from the IsNotClosed and IsClosed flags, which
        ''' must be mutually exclusive. For example IsNotClosed = True and IsClosed = False gives a
        ''' count of 1 and runs CloseDispatchPallet; both True gives 2 and both False gives 0, and
        ''' either of those is logged as a runtime error and shown to the user instead of acting.
        ''' </summary>
        Public Sub CloseDispatchPalletButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim closedispatchpalletbutton_close As Boolean = .IsNotClosed.Value
                Dim closedispatchpalletbutton_reopen As Boolean = .IsClosed.Value

                Dim actionCount As Integer = GeneralHelpers.BoolCount(closedispatchpalletbutton_close, closedispatchpalletbutton_reopen)

                If actionCount = 1 Then
                    If closedispatchpalletbutton_close Then _cfg.BusinessLogic.CloseDispatchPallet()
                    If closedispatchpalletbutton_reopen Then _cfg.BusinessLogic.ReOpenDispatchPallet()
                Else
                    Dim errorMsg As String = String.Empty
                    If actionCount = 0 Then errorMsg = "There is no valid action for this button"
                    If actionCount > 1 Then errorMsg = "There is more than one valid action for this button"
                    My.Forms.MainForm.LogScreenRuntimeError(errorMsg)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(errorMsg)
                End If
            End With
        End Sub
        ''' <summary>
        ''' Delegates to StockLocation_CompleteDispatchPallet, which asks for confirmation before
        ''' running the procedure.
        ''' </summary>
        Public Sub Main_StockLocation_CompleteDispatchPalletButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.BusinessLogic.StockLocation_CompleteDispatchPallet()
            End With
        End Sub
        ''' <summary>
        ''' Builds an Excel asset report for this pallet, filtered by the dispatch layer chosen in
        ''' the Asset tab filter combo box. A False return from OpenAsExcel shows the helper's
        ''' ErrorMessage; a CacheItemException shows its user-facing message, any other exception
        ''' shows the raw exception message, and both exception kinds are logged.
        ''' </summary>
        Public Sub Asset_ExportAssetReportToExcelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.Asset_DispatchPallet.Excel.Report(.DispatchPalletStockLocationID, .Asset_DispatchLayerStockLocationIDFilterComboBox.SelectedValue))
                    If Not reportHelper.OpenAsExcel Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.Message)
                End Try
            End With
        End Sub
        ''' <summary>
        ''' Keyboard shortcuts for the screen, matched with Select Case True so only the first
        ''' matching case runs. F7 moves focus backwards and F8 forwards from the active control.
        ''' F12 and F11 only focus the Save or Cancel button, while Alt+S and Alt+C also run the
        ''' click logic, and only when that button's current permission is Enabled and the Main tab
        ''' is selected.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    Select Case True
                        Case e.KeyCode = Keys.F7
                            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Case e.KeyCode = Keys.F8
                            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Case e.KeyCode = Keys.F12
                            If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
                        ' The comparison binds tighter than And, so this case means Alt is held
                        ' and the key is S.
                        Case e.Alt And e.KeyCode = Keys.S
                            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                           AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                                .Fields.MainSaveButton.Select()
                                ' Called with Nothing arguments; MainSaveButton_Click checks the
                                ' button permission and the pre-save validation again itself.
                                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        Case e.KeyCode = Keys.F11
                            If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
                        Case e.Alt And e.KeyCode = Keys.C
                            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                           AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                                .Fields.MainCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                    End Select
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' Screen data errors carry their own parameter text and user message into the
                ' abort, while other exceptions are passed on their own.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The Finally block reports a critical error whenever the abort flag is set,
                ' including a flag set before this handler ran.
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Prepares the Main tab's dispatch layer grid: it initialises the grid on first use,
        ''' recomputes the visibility of its dropdown menu items on every call, and rebinds the data
        ''' only when the screen is not yet initialised, the grid is dirty or the cached data is no
        ''' longer valid. After a rebind the grid's dependency permission is set to Enabled.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.StockLocation_DispatchLayerGrid.IsInitialised _
            Then _cfg.Fields.StockLocation_DispatchLayerGrid.Initialise()
            ' Runs before the rebind check so the menu item permissions follow the current record
            ' state even when the existing data is reused.
            _cfg.BusinessLogic.RefreshState_StockLocation_DispatchLayerGrid()
            If Not _cfg.IsInitialised _
            OrElse _cfg.Fields.StockLocation_DispatchLayerGrid.IsDirty _
            OrElse Not StockLocation_DispatchLayerGrid_DATA.IsValid Then

                _cfg.DataBinder.Refresh_StockLocation_DispatchLayerGrid()
                _cfg.Fields.StockLocation_DispatchLayerGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub
        ''' <summary>
        ''' The Asset tab refresh does nothing while a tab filter refresh is in progress or the
        ''' filter event tally reports events. With valid filters the grid is initialised and
        ''' rebound under the same conditions as the other tabs; with invalid filters it is cleared
        ''' and its dependency permission set to Invisible, which hides it until the filters are
        ''' valid again.
        ''' </summary>
        Public Sub RefreshGrids_AssetTab(sender As Object, e As EventArgs)
            If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso Not _cfg.TabFilterEventTally.HasEvents Then
                If _cfg.DataBinder.AssetTabFilters_IsValid Then
                    If Not _cfg.Fields.Asset_DispatchPalletGrid.IsInitialised _
                    Then _cfg.Fields.Asset_DispatchPalletGrid.Initialise()
                    If Not _cfg.IsInitialised _
                    OrElse _cfg.Fields.Asset_DispatchPalletGrid.IsDirty _
                    OrElse Not Asset_DispatchPalletGrid_DATA.IsValid Then
                        _cfg.DataBinder.Refresh_Asset_DispatchPalletGrid()
                        _cfg.Fields.Asset_DispatchPalletGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    End If
                Else
                    _cfg.Fields.Asset_DispatchPalletGrid.Clear()
                    _cfg.Fields.Asset_DispatchPalletGrid.ControlPermissions.DependencyPermissionType = PermissionType.Invisible
                End If
            End If
        End Sub
        ''' <summary>
        ''' Same initialise-once and conditional rebind as the Main tab, for the asset movement
        ''' grid, with no state refresh of its menu items.
        ''' </summary>
        Public Sub RefreshGrids_Movement_DispatchPalletTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Movement_DispatchPalletGrid.IsInitialised _
            Then _cfg.Fields.Movement_DispatchPalletGrid.Initialise()
            If Not _cfg.IsInitialised _
    OrElse _cfg.Fields.Movement_DispatchPalletGrid.IsDirty _
    OrElse Not Movement_DispatchPalletGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Movement_DispatchPalletGrid()
                _cfg.Fields.Movement_DispatchPalletGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub
        ''' <summary>
        ''' Same pattern for the grid of this pallet's own stock location movements.
        ''' </summary>
        Public Sub RefreshGrids_StockLocationMovement_DispatchPalletTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.StockLocationMovementGrid.IsInitialised _
            Then _cfg.Fields.StockLocationMovementGrid.Initialise()
            If Not _cfg.IsInitialised _
OrElse _cfg.Fields.StockLocationMovementGrid.IsDirty _
OrElse Not StockLocationMovementGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_StockLocationMovementGrid()
                _cfg.Fields.StockLocationMovementGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub
        ''' <summary>
        ''' Recomputes dropdown menu items 1 and 2 of the dispatch layer grid from a fresh State,
        ''' built here with GetState without updating CurrentState. Each item is reset first so an
        ''' earlier Invisible does not linger, then made Invisible when the pallet is on a load or
        ''' its previous active flag is False. ApplyPermissionType then pushes the result to the
        ''' items, and item 0 is neither reset nor changed here.
        ''' </summary>
        Public Sub RefreshState_StockLocation_DispatchLayerGrid()
            Try
                With _cfg.Fields
                    Dim gridState As State = GetState()
                    .StockLocation_DispatchLayerGrid.ControlPermissions.ResetState()
                    Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.ResetState()
                    Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.ResetState()
                    If gridState.IsOnLoad Then Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If gridState.NotPrevIsActive Then Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If gridState.IsOnLoad Then Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If gridState.NotPrevIsActive Then Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.StatePermissionType = PermissionType.Invisible
                    Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.ApplyPermissionType()
                    Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Handles the dispatch layer grid's row buttons by name. The edit button opens another
        ''' instance of this same screen type for the row's StockLocationID, starting on the Asset
        ''' tab and also passing the current pallet's StockLocationID; a row without a
        ''' StockLocationID is ignored.
        ''' </summary>
        Public Sub StockLocation_DispatchLayerGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "STOCKLOCATION_DISPATCHLAYERGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON"
                        If row.Value(Fields.StockLocation_DispatchLayerGrid_Columns.StockLocationID) Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {.Asset_DispatchLayerStockLocationID = row.Value(Fields.StockLocation_DispatchLayerGrid_Columns.StockLocationID), .IsAssetTab = True, .StockLocationID = _cfg.Fields.StockLocationID})
                    ' The complete button first runs the PreNav custom method. An unsuccessful
                    ' result shows its message if it has one and stops, and an exception is logged
                    ' and also stops, so the completion procedure runs only after a successful
                    ' custom check.
                    Case "STOCKLOCATION_DISPATCHLAYERGRID_STOCKLOCATION_COMPLETESTOCKLAYERBUTTON"
                        Try
                            _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocation_DispatchLayerGrid_StockLocation_CompleteStockLayerButton_PreNav(sender, row)
                            If Not _cfg.CustomMethodResult.Success Then
                                If _cfg.CustomMethodResult.HasMessage Then
                                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                                End If
                                Exit Sub
                            End If
                        Catch ex As System.Exception
                            MainForm.LogCustomMethodException(ex)
                            Exit Sub
                        End Try
                        _cfg.BusinessLogic.StockLocation_CompleteDispatchLayer(row)
                    ' Undo has no custom pre-check and goes straight to the procedure.
                    Case "STOCKLOCATION_DISPATCHLAYERGRID_STOCKLOCATION_UNDOCOMPLETEDISPATCHLAYERBUTTON"
                        _cfg.BusinessLogic.StockLocation_UndoCompleteDispatchLayer(row)
                End Select
            End With
        End Sub
        ''' <summary>
        ''' Opens the asset details screen for the row's AssetID; a row without an AssetID does
        ''' nothing.
        ''' </summary>
        Public Sub Asset_DispatchPalletGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "ASSET_DISPATCHPALLETGRID_EDITASSETBUTTON"
                        If row.Value(Fields.Asset_DispatchPalletGrid_Columns.AssetID) Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration), New GALROREN.Main.Screens.Asset.Details.SpawnParameters() With {.AssetID = row.Value(Fields.Asset_DispatchPalletGrid_Columns.AssetID)})
                End Select
            End With
        End Sub
        ''' <summary>
        ''' Each button opens the screen linked to the row, a pick list or a stocktake, passing that
        ''' row's PickListID or StocktakeID. In both cases the guard checks the row's MovementID
        ''' before anything opens.
        ''' </summary>
        Public Sub StockLocationMovementGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON"
                        If row.Value(Fields.StockLocationMovementGrid_Columns.MovementID) Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.PickList.Details.Configuration), New GALROREN.Main.Screens.PickList.Details.SpawnParameters() With {.PickListID = row.Value(Fields.StockLocationMovementGrid_Columns.PickListID)})
                    Case "STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON"
                        If row.Value(Fields.StockLocationMovementGrid_Columns.MovementID) Is Nothing Then Exit Sub
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Stocktake.Details.Configuration), New GALROREN.Main.Screens.Stocktake.Details.SpawnParameters() With {.StocktakeID = row.Value(Fields.StockLocationMovementGrid_Columns.StocktakeID)})
                End Select
            End With
        End Sub
        ''' <summary>
        ''' A double click acts as the edit button, dropdown item 0, when that item is Enabled, or
        ''' when it is Disabled but is not a data action and its IsModal flag is False. Any other
        ''' permission, such as Invisible, ignores the double click.
        ''' </summary>
        Friend Sub StockLocation_DispatchLayerGrid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                If Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                OrElse (Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Disabled _
                           AndAlso Not Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction _
                           AndAlso Not Fields.StockLocation_DispatchLayerGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) Then
                    StockLocation_DispatchLayerGrid_ButtonClick(sender, "STOCKLOCATION_DISPATCHLAYERGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON", row)
                End If
            End With
        End Sub
        ''' <summary>
        ''' Same rule for the asset grid, based on the EditAssetButton column's permissions.
        ''' </summary>
        Friend Sub Asset_DispatchPalletGrid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                If Fields.Asset_DispatchPalletGrid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                OrElse (Fields.Asset_DispatchPalletGrid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Disabled _
                           AndAlso Not Fields.Asset_DispatchPalletGrid_Columns.EditAssetButton.IsDataAction _
                           AndAlso Not Fields.Asset_DispatchPalletGrid_Columns.EditAssetButton.ControlPermissions.IsModal) Then
                    Asset_DispatchPalletGrid_ButtonClick(sender, "ASSET_DISPATCHPALLETGRID_EDITASSETBUTTON", row)
                End If
            End With
        End Sub
        ''' <summary>
        ''' Handles a change to the Asset tab filter. The event tally is raised while the cached
        ''' asset grid data is discarded, so RefreshGrids_AssetTab does nothing if it is reached in
        ''' that window; the tally is lowered before the explicit refresh rebinds the grid.
        ''' RefreshState follows because GetState reads that cache to decide whether the Excel
        ''' export button is shown.
        ''' </summary>
        Public Sub Asset_DispatchLayerStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.TabFilterEventTally.Increment()
                    Asset_DispatchPalletGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()
                    _cfg.BusinessLogic.RefreshGrids_AssetTab(sender, e)
                    RefreshState()
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' An edit to the dispatch load marks the binder dirty and updates the modal permissions.
        ''' No State refresh is made here because GetState reads the bound IsOnLoad field, not this
        ''' combo box.
        ''' </summary>
        Public Sub DispatchLoadIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing)
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Unlike the other field edits this also calls RefreshState, because GetState reads the
        ''' checkbox's IsChecked value, which affects the close, complete and other buttons.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing)
                    RefreshState()
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Layer count edits only affect dirty tracking and the modal permissions.
        ''' </summary>
        Public Sub LayerCountTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing)
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Switches the application between normal and modal editing according to the data binder's
        ''' dirty flag. Becoming dirty sets permission to Disabled and nonModalPermission to
        ''' Invisible: the main form becomes modal, other windows, both menus and every tab except
        ''' Main are disabled, and the action buttons are hidden. Becoming clean sets both back to
        ''' Enabled, and the Save and Cancel buttons are recomputed on every call.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields
                ' A Static local keeps its value between calls and starts False, so the block
                ' below runs only when the dirty flag has changed since the last call.
                Static prev_dirty As Boolean
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Fixed at True here, so the Save button depends only on the dirty flag.
                Dim isValid As Boolean = True
                If isDirty <> prev_dirty Then
                    prev_dirty = isDirty
                    Dim permission As PermissionType
                    Dim nonModalPermission As PermissionType
                    ' Together with SetNonActiveWindows and the menu permissions below, this ties
                    ' the main form's modal state to the dirty flag.
                    App.MainForm.IsModal = isDirty
                    If isDirty Then
                        permission = PermissionType.Disabled
                        nonModalPermission = PermissionType.Invisible
                    Else
                        permission = PermissionType.Enabled
                        nonModalPermission = PermissionType.Enabled
                    End If
                    App.MainForm.SetNonActiveWindows(permission)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permission
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permission
                    ' Main is excluded so the tab being edited stays usable while every other tab
                    ' takes the modal permission.
                    SetScreenTabModalPermissionType("Main", permission)
                    .PrintLabelButton.ControlPermissions.ModalPermissionType = nonModalPermission
                    .CloseDispatchPalletButton.ControlPermissions.ModalPermissionType = nonModalPermission
                    ' The field controls take the modal permission only for the DatabaseUpdate and
                    ' Cancel interactions; any other interaction type leaves them unchanged.
                    Select Case userInteractionType
                        Case UserInteractionType.DatabaseUpdate
                            .AddedTextTextBox.ControlPermissions.ModalPermissionType = permission
                            .ClosedTextTextBox.ControlPermissions.ModalPermissionType = permission
                            .CompletedTextTextBox.ControlPermissions.ModalPermissionType = permission
                            .DispatchLoadIDComboBox.ControlPermissions.ModalPermissionType = permission
                            .IsActiveCheckBox.ControlPermissions.ModalPermissionType = permission
                            .LayerCountTextBox.ControlPermissions.ModalPermissionType = permission
                            .LocationNameTextBox.ControlPermissions.ModalPermissionType = permission
                            .SalesOrderLine_IsInStockCountTextBox.ControlPermissions.ModalPermissionType = permission
                            .StockLocationNameTextBox.ControlPermissions.ModalPermissionType = permission
                            .StockLocationStatusNameTextBox.ControlPermissions.ModalPermissionType = permission
                            .StockLocationStockLocationNameTextBox.ControlPermissions.ModalPermissionType = permission
                        Case UserInteractionType.Cancel
                            .AddedTextTextBox.ControlPermissions.ModalPermissionType = permission
                            .ClosedTextTextBox.ControlPermissions.ModalPermissionType = permission
                            .CompletedTextTextBox.ControlPermissions.ModalPermissionType = permission
                            .DispatchLoadIDComboBox.ControlPermissions.ModalPermissionType = permission
                            .IsActiveCheckBox.ControlPermissions.ModalPermissionType = permission
                            .LayerCountTextBox.ControlPermissions.ModalPermissionType = permission
                            .LocationNameTextBox.ControlPermissions.ModalPermissionType = permission
                            .SalesOrderLine_IsInStockCountTextBox.ControlPermissions.ModalPermissionType = permission
                            .StockLocationNameTextBox.ControlPermissions.ModalPermissionType = permission
                            .StockLocationStatusNameTextBox.ControlPermissions.ModalPermissionType = permission
                            .StockLocationStockLocationNameTextBox.ControlPermissions.ModalPermissionType = permission
                    End Select
                    .Main_StockLocation_CompleteDispatchPalletButton.ControlPermissions.ModalPermissionType = nonModalPermission
                    .Main_EditStockLocation_MoveButton.ControlPermissions.ModalPermissionType = nonModalPermission
                    .Main_EditDispatchLoadButton.ControlPermissions.ModalPermissionType = nonModalPermission
                End If
                ' Example: dirty True gives Save Enabled, and dirty False gives Save Invisible.
                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If
                ' Cancel also stays visible on a new record with no StockLocationID when nothing
                ' has been edited. CancelButton_Click handles that case by closing the screen;
                ' otherwise Cancel appears only while the binder is dirty.
                If isDirty OrElse Not .StockLocationID.HasValue Then
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
                End If
            End With
        End Sub
        ''' <summary>
        ''' Applies a modal permission to every screen tab except the named one. Names are compared
        ''' as exact strings, so a name that matches none of them excludes nothing.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
            With _cfg.Fields
                If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "Asset" Then .AssetTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "Movement_DispatchPallet" Then .Movement_DispatchPalletTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "StockLocationMovement_DispatchPallet" Then .StockLocationMovement_DispatchPalletTab.ControlPermissions.ModalPermissionType = permissionType
            End With
        End Sub
        ''' <summary>
        ''' Builds a State snapshot from the bound fields and the asset grid cache. The flags are
        ''' computed with GeneralHelpers.ExactMatch against a literal True or False, and the asset
        ''' data flag is True when the cache item is missing or its data is empty. The arguments are
        ''' positional, so their order must match the State constructor.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Not .StockLocationID.HasValue,
                                   .StockLocationID.HasValue,
                                   Asset_DispatchPalletGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Asset_DispatchPalletGrid_DATA.CacheItem.Data),
                                   GeneralHelpers.ExactMatch(.IsClosed, True),
                                   GeneralHelpers.ExactMatch(.IsComplete, True),
                                   GeneralHelpers.ExactMatch(.IsEmpty, True),
                                   GeneralHelpers.ExactMatch(.IsActiveCheckBox.IsChecked, False),
                                   GeneralHelpers.ExactMatch(.IsClosed, False) AndAlso GeneralHelpers.ExactMatch(.IsComplete, False) AndAlso GeneralHelpers.ExactMatch(.IsOnLoad, False),
                                   GeneralHelpers.ExactMatch(.IsOnLoad, False),
                                   GeneralHelpers.ExactMatch(.IsOnLoad, True),
                                   GeneralHelpers.ExactMatch(.PrevIsActive, False))
            End With
        End Function
        ''' <summary>
        ''' Recomputes CurrentState and then the state permission layer of the tabs, editable fields
        ''' and action buttons. Every control is reset first, and every matching rule can only set
        ''' Disabled or Invisible, so several rules simply combine before ApplyPermissionType pushes
        ''' the result. The method returns without any change while a tab filter refresh is in
        ''' progress.
        ''' </summary>
        Public Sub RefreshState()
            Try
                If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
                With _cfg.Fields
                    _currentState = GetState()
                    .MainTab.ControlPermissions.ResetState()
                    .AssetTab.ControlPermissions.ResetState()
                    .Movement_DispatchPalletTab.ControlPermissions.ResetState()
                    .StockLocationMovement_DispatchPalletTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .AssetTab.Name Then .AssetTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .Movement_DispatchPalletTab.Name Then .Movement_DispatchPalletTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StockLocationMovement_DispatchPalletTab.Name Then .StockLocationMovement_DispatchPalletTab.ControlPermissions.ResetState()
                    .DispatchLoadIDComboBox.ControlPermissions.ResetState()
                    .IsActiveCheckBox.ControlPermissions.ResetState()
                    .LayerCountTextBox.ControlPermissions.ResetState()
                    .PrintLabelButton.ControlPermissions.ResetState()
                    .CloseDispatchPalletButton.ControlPermissions.ResetState()
                    .Main_StockLocation_CompleteDispatchPalletButton.ControlPermissions.ResetState()
                    .Main_EditStockLocation_MoveButton.ControlPermissions.ResetState()
                    .Main_EditDispatchLoadButton.ControlPermissions.ResetState()
                    .Asset_ExportAssetReportToExcelButton.ControlPermissions.ResetState()
                    If _currentState.Add Then .DispatchLoadIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.IsNotClosedOrCompleteOrOnLoad Then .DispatchLoadIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.IsOnLoad Then .IsActiveCheckBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.NotPrevIsActive Then .IsActiveCheckBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.IsClosed Then .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.IsOnLoad Then .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.NotPrevIsActive Then .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    ' A new record hides the Asset tab and both movement tabs; if one of them is
                    ' selected, the default tab is selected so the hidden tab does not stay
                    ' current.
                    If _currentState.Add Then
                        .AssetTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
                        If .Tabs.SelectedTab = .AssetTab.Name Then .Tabs.SelectDefaultTab()
                    End If
                    If _currentState.Add Then
                        .Movement_DispatchPalletTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
                        If .Tabs.SelectedTab = .Movement_DispatchPalletTab.Name Then .Tabs.SelectDefaultTab()
                    End If
                    If _currentState.Add Then
                        .StockLocationMovement_DispatchPalletTab.ControlPermissions.StatePermissionType = PermissionType.Invisible
                        If .Tabs.SelectedTab = .StockLocationMovement_DispatchPalletTab.Name Then .Tabs.SelectDefaultTab()
                    End If
                    ' Example: for a new record the dispatch load combo box is disabled and the
                    ' print and close buttons are hidden, whatever else the state holds.
                    If _currentState.Add Then .PrintLabelButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If _currentState.Add Then .CloseDispatchPalletButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If _currentState.IsComplete Then .CloseDispatchPalletButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If _currentState.IsEmpty Then .CloseDispatchPalletButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If _currentState.IsNotActive Then .CloseDispatchPalletButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If _currentState.IsOnLoad Then .CloseDispatchPalletButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If _currentState.IsComplete Then .Main_StockLocation_CompleteDispatchPalletButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If _currentState.IsNotActive Then .Main_StockLocation_CompleteDispatchPalletButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If _currentState.IsOnLoad Then .Main_StockLocation_CompleteDispatchPalletButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If _currentState.IsOnLoad Then .Main_EditStockLocation_MoveButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If _currentState.NotPrevIsActive Then .Main_EditStockLocation_MoveButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    ' The edit dispatch load button is shown only while the pallet is on a load.
                    If _currentState.IsNotOnLoad Then .Main_EditDispatchLoadButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    If _currentState.HasNoAsset_DispatchPalletGridData Then .Asset_ExportAssetReportToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
                    ' Apply runs only after all rules, so each control is updated once with the
                    ' combined result.
                    .DispatchLoadIDComboBox.ControlPermissions.ApplyPermissionType()
                    .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                    .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
                    .PrintLabelButton.ControlPermissions.ApplyPermissionType()
                    .CloseDispatchPalletButton.ControlPermissions.ApplyPermissionType()
                    .Main_StockLocation_CompleteDispatchPalletButton.ControlPermissions.ApplyPermissionType()
                    .Main_EditStockLocation_MoveButton.ControlPermissions.ApplyPermissionType()
                    .Main_EditDispatchLoadButton.ControlPermissions.ApplyPermissionType()
                    .Asset_ExportAssetReportToExcelButton.ControlPermissions.ApplyPermissionType()
                    .MainTab.ControlPermissions.ApplyPermissionType()
                    .AssetTab.ControlPermissions.ApplyPermissionType()
                    .Movement_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
                    .StockLocationMovement_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .AssetTab.Name Then .AssetTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .Movement_DispatchPalletTab.Name Then .Movement_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StockLocationMovement_DispatchPalletTab.Name Then .StockLocationMovement_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Saves only when the Save button is currently Enabled and Main_PreSave passes; this also
        ''' guards the Alt+S path, which calls here with Nothing arguments. The screen is refreshed
        ''' only when Main_Save returns True.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim allSafe As Boolean = True
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
            AndAlso _cfg.DataBinder.Main_PreSave Then               'Ensure valid enabled button could be used to save
                If _cfg.DataBinder.Main_Save() And allSafe Then _cfg.Refresh()
            End If
        End Sub
        ''' <summary>
        ''' For an existing record, cancel reloads it through Refresh. For an unsaved new record the
        ''' dirty flag is cleared first, so Main_RefreshControlPermissions sees a change to clean
        ''' and restores the application's normal state before the screen is closed.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            If _cfg.Fields.StockLocationID.HasValue Then
                _cfg.Refresh()
            Else
                _cfg.DataBinder.IsDirty = False
                Main_RefreshControlPermissions(UserInteractionType.Cancel)
                RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
            End If
        End Sub
        ''' <summary>
        ''' Colours the status text box from TrafficLightID. A default background is set before the
        ''' optional override, so a record without a traffic light does not keep the previous
        ''' record's background.
        ''' </summary>
        Friend Sub ApplyTrafficLight()
            With _cfg.Fields
                .StockLocationStatusNameTextBox.ForeColor = New Drawing.Color                                                        'Clears the previously set forecolor if value is nothing
                .StockLocationStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
                ' When a TrafficLightID is present, that value drives both the foreground and the
                ' background lookups and replaces the default background.
                If .TrafficLightID.HasValue Then
                    .StockLocationStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                    .StockLocationStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
                End If
                .StockLocationStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
        ''' <summary>
        ''' For an existing record the tab captions show counts from the screen data cache; for
        ''' example a SALESORDERLINE_ISINSTOCKCOUNT of 5 gives "Assets (5)". A new record gets the
        ''' plain captions without counts.
        ''' </summary>
        Friend Sub ApplyTabCount()
            With _cfg.Fields
                If .StockLocationID.HasValue Then
                    .Tabs.SetCaption("Asset", "Assets (" & CStr(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_DispatchPallet.Fields.SALESORDERLINE_ISINSTOCKCOUNT)) & ")")
                    .Tabs.SetCaption("Movement_DispatchPallet", "Asset Movements (" & CStr(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_DispatchPallet.Fields.TOTALMOVEMENTCOUNT)) & ")")
                    .Tabs.SetCaption("StockLocationMovement_DispatchPallet", "Dispatch Pallet Movements (" & CStr(SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_DispatchPallet.Fields.DISPATCHPALLETMOVEMENTCOUNT)) & ")")
                Else
                    .Tabs.SetCaption("Asset", "Assets")
                    .Tabs.SetCaption("Movement_DispatchPallet", "Asset Movements")
                    .Tabs.SetCaption("StockLocationMovement_DispatchPallet", "Dispatch Pallet Movements")
                End If
            End With
        End Sub
        ''' <summary>
        ''' Runs the close procedure with its flag False for this pallet, and ReOpenDispatchPallet
        ''' calls the same procedure with True. Non-validation failures are logged, every failure is
        ''' shown to the user, and the screen is refreshed whether the call succeeded or not; the
        ''' return value reports the success.
        ''' </summary>
        Friend Function CloseDispatchPallet() As Boolean
            With _cfg.Fields
                Dim result As ProcResult
                Dim success As Boolean = True
                result = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CloseDispatchPallet.Execute(False, .StockLocationID)
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If
                _cfg.Refresh()
                Return success
            End With
        End Function
        ''' <summary>
        ''' Reverses CloseDispatchPallet with the same failure reporting and the same refresh after
        ''' every call.
        ''' </summary>
        Friend Function ReOpenDispatchPallet() As Boolean
            With _cfg.Fields
                Dim result As ProcResult
                Dim success As Boolean = True
                result = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CloseDispatchPallet.Execute(True, .StockLocationID)
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If
                _cfg.Refresh()
                Return success
            End With
        End Function
        ''' <summary>
        ''' Completes the layer identified by the row's StockLocationID by passing False;
        ''' StockLocation_UndoCompleteDispatchLayer passes True to the same procedure.
        ''' </summary>
        Friend Function StockLocation_CompleteDispatchLayer(row As GridRow) As Boolean
            With _cfg.Fields
                Dim result As ProcResult
                Dim success As Boolean = True
                result = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CompleteDispatchLayer.Execute(False,
                                                                                                       row.Value(Fields.StockLocation_DispatchLayerGrid_Columns.StockLocationID))
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If
                _cfg.Refresh()
                Return success
            End With
        End Function
        ''' <summary>
        ''' Asks the user to confirm before completing every dispatch layer of this pallet.
        ''' Answering No returns False without running the procedure or refreshing.
        ''' </summary>
        Friend Function StockLocation_CompleteDispatchPallet() As Boolean
            With _cfg.Fields
                Dim result As ProcResult
                Dim success As Boolean = True
                Dim message = "Are you sure you want to mark all Dispatch Layer(s) as complete?"
                ' The message is a non-empty literal, so the confirmation is always shown.
                If Not String.IsNullOrEmpty(message) AndAlso RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then
                    Return False
                End If
                result = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CompleteDispatchPallet.Execute(.StockLocationID)
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If
                _cfg.Refresh()
                Return success
            End With
        End Function
        ''' <summary>
        ''' Undoes StockLocation_CompleteDispatchLayer for the row's layer, with the same failure
        ''' reporting and refresh.
        ''' </summary>
        Friend Function StockLocation_UndoCompleteDispatchLayer(row As GridRow) As Boolean
            With _cfg.Fields
                Dim result As ProcResult
                Dim success As Boolean = True
                result = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CompleteDispatchLayer.Execute(True,
                                                                                                       row.Value(Fields.StockLocation_DispatchLayerGrid_Columns.StockLocationID))
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If
                _cfg.Refresh()
                Return success
            End With
        End Function
    End Class
End Namespace
