' Drives the details screen for one handling-unit stock location: it answers button clicks, grid
' clicks, hotkeys and tab changes, and keeps control permissions in step with the record's state.
' Every member works through the shared Configuration held in _cfg, which holds the fields, the
' data binder and the abort flag. Changes to the data are handled in two layers.
' Main_RefreshControlPermissions locks the rest of the application while there are unsaved edits.
' RefreshState derives a State from the loaded record and disables or hides controls from it. The
' grid refresh methods load their tab's grid only when it has not been initialised, is dirty or
' holds stale cached data.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports Security = RalnoRo.WinForms.Security

Namespace StockLocation_HandlingUnit.Details
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration: the fields, the data binder, custom methods and the
        ''' abort-and-close flag are all reached through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Set only by RefreshState, so it stays Nothing until RefreshState first completes past
        ''' its filter-refresh guard.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration; grids and state are built later by the refresh methods.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Every tab switch refreshes the whole screen configuration, not just the tab that was
        ''' selected.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            _cfg.Refresh()
        End Sub

#Region " Main methods "

        ''' <summary>
        ''' Opens the move dialog for the current location. If the binder is dirty when the dialog
        ''' returns, the screen is not refreshed, so unsaved edits on the Main tab stay in place.
        ''' </summary>
        Public Sub MAIN_EDITSTOCKLOCATION_MOVEBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                App.MainForm.OpenDialog(GetType(StockLocation_Move.Editor.Configuration), New StockLocation_Move.Editor.SpawnParameters With {.StockLocationID = _cfg.Fields.StockLocationID})
                If Not _cfg.DataBinder.IsDirty Then
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Hands the print action to the configured custom method and keeps its result on _cfg. A
        ''' failure here is only logged, so unlike the other handlers it never sets the abort flag
        ''' or closes the screen.
        ''' </summary>
        Public Sub PrintLabelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.PrintLabelButton_Click(sender, e)
                    ' The result's message is shown only when it reports one, so a silent success
                    ' produces no dialog.
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                End Try
            End With
        End Sub

#End Region


#Region " Standard Methods "

        ''' <summary>
        ''' F7 and F8 move focus between controls, passing opposite direction flags. F12 and F11
        ''' only focus Save or Cancel. Alt+S and Alt+C focus the button and also run its click
        ''' handler.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' The permission check stops the shortcut from saving while the Save
                        ' button is disabled or hidden by the modal rules.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            ' In a single-line If, both statements after the colon belong to the
                            ' Then, so selecting and clicking happen only on the Main tab.
                            If .Fields.Tabs.SelectedTab = "Main" Then .Fields.MainSaveButton.Select() : .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "Main" Then .Fields.MainCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The grid is initialised on first visit. It is reloaded when the screen is still loading,
        ''' the grid is marked dirty, or its cached data is no longer valid. For example, the first
        ''' time this tab opens, the grid is uninitialised and _cfg.IsInitialised is false, so it is
        ''' both initialised and loaded.
        ''' </summary>
        Public Sub RefreshGrids_StockLocation_StockCageByHandlingUnitTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.StockLocation_StockCageByHandlingUnitGrid.IsInitialised Then
                _cfg.Fields.StockLocation_StockCageByHandlingUnitGrid.Initialise()
            End If
            If Not _cfg.IsInitialised OrElse _cfg.Fields.StockLocation_StockCageByHandlingUnitGrid.IsDirty OrElse Not StockLocation_StockCageByHandlingUnitGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_StockLocation_StockCageByHandlingUnitGrid()
                ' After a reload the grid's dependency permission is set to Enabled, which lifts
                ' any dependency lock left on it.
                _cfg.Fields.StockLocation_StockCageByHandlingUnitGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Does nothing while a tab filter refresh is in progress or the filter tally reports
        ''' pending events. This lets filter handlers suppress reloads until they finish.
        ''' </summary>
        Public Sub RefreshGrids_StockLocationMovement_HandlingUnitStockCageTab(sender As Object, e As EventArgs)
            If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso Not _cfg.TabFilterEventTally.HasEvents Then
                ' With valid filters the grid follows the same lazy load rule as the other tabs.
                ' With invalid filters it is emptied and its dependency permission set to
                ' Disabled, so stale rows are never shown.
                If _cfg.DataBinder.StockLocationMovement_HandlingUnitStockCageTabFilters_IsValid Then
                    If Not _cfg.Fields.StockLocationMovement_HandlingUnitStockCageGrid.IsInitialised Then
                        _cfg.Fields.StockLocationMovement_HandlingUnitStockCageGrid.Initialise()
                    End If
                    If Not _cfg.IsInitialised OrElse _cfg.Fields.StockLocationMovement_HandlingUnitStockCageGrid.IsDirty OrElse Not StockLocationMovement_HandlingUnitStockCageGrid_DATA.IsValid Then
                        _cfg.DataBinder.Refresh_StockLocationMovement_HandlingUnitStockCageGrid()
                        _cfg.Fields.StockLocationMovement_HandlingUnitStockCageGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                    End If
                Else
                    _cfg.Fields.StockLocationMovement_HandlingUnitStockCageGrid.Clear()
                    _cfg.Fields.StockLocationMovement_HandlingUnitStockCageGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same lazy initialise-and-reload rule as the stock cage tab, applied to the handling-unit
        ''' movement grid.
        ''' </summary>
        Public Sub RefreshGrids_StockLocationMovement_HandlingUnitTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.StockLocationMovementGrid.IsInitialised Then
                _cfg.Fields.StockLocationMovementGrid.Initialise()
            End If
            If Not _cfg.IsInitialised OrElse _cfg.Fields.StockLocationMovementGrid.IsDirty OrElse Not StockLocationMovementGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_StockLocationMovementGrid()
                _cfg.Fields.StockLocationMovementGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
            End If
        End Sub

#End Region

#Region " Grid methods "

        ''' <summary>
        ''' Dispatches grid button clicks by their upper-case name constant. Unknown names fall
        ''' through the Select and do nothing.
        ''' </summary>
        Public Sub StockLocation_StockCageByHandlingUnitGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName

                    Case "STOCKLOCATION_STOCKCAGEBYHANDLINGUNITGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
                        ' A row with no StockLocationID opens nothing. Otherwise the value is cast
                        ' to Integer? and passed as the spawn parameter of the stock cage details
                        ' screen.
                        If Not row.Value(Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.StockLocationID) Is Nothing Then
                            App.MainForm.OpenScreen(GetType(StockLocation_StockCage.Details.Configuration), New StockLocation_StockCage.Details.SpawnParameters With {.StockLocationID = CType(row.Value(Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.StockLocationID), Integer?)}, False)
                        End If
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Both buttons first require a movement ID on the row. They then open either the pick list
        ''' or the stocktake details screen, keyed by that row's matching ID column.
        ''' </summary>
        Public Sub StockLocationMovementGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName

                    Case "STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON"
                        If Not row.Value(Fields.StockLocationMovementGrid_Columns.MovementID) Is Nothing Then
                            App.MainForm.OpenScreen(GetType(PickList.Details.Configuration), New PickList.Details.SpawnParameters With {.PickListID = CType(row.Value(Fields.StockLocationMovementGrid_Columns.PickListID), Integer?)}, False)
                        End If

                    Case "STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON"
                        If Not row.Value(Fields.StockLocationMovementGrid_Columns.MovementID) Is Nothing Then
                            App.MainForm.OpenScreen(GetType(Stocktake.Details.Configuration), New Stocktake.Details.SpawnParameters With {.StocktakeID = CType(row.Value(Fields.StockLocationMovementGrid_Columns.StocktakeID), Integer?)}, False)
                        End If

                End Select
            End With
        End Sub

        ''' <summary>
        ''' A double-click runs the edit button's action when the button is enabled. It also runs it
        ''' when the button is hidden, is not a data action and is not modal. So a hidden, non-data,
        ''' non-modal button still opens the row, while a disabled one does not.
        ''' </summary>
        Friend Sub StockLocation_StockCageByHandlingUnitGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse (Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Hidden AndAlso Not Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.EditStockLocation_StockCageButton.IsDataAction AndAlso Not Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.EditStockLocation_StockCageButton.ControlPermissions.IsModal) Then StockLocation_StockCageByHandlingUnitGrid_ButtonClick(sender, "STOCKLOCATION_STOCKCAGEBYHANDLINGUNITGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", row)
            End With
        End Sub

        ''' <summary>
        ''' Uses the permissions of the first dropdown menu item, under the same
        ''' enabled-or-harmless-hidden rule. It also requires the row's HasPickListID to be true, so
        ''' a double-click can only open a pick list, never a stocktake.
        ''' </summary>
        Friend Sub StockLocationMovementGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If (Fields.StockLocationMovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse (Fields.StockLocationMovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.Hidden AndAlso Not Fields.StockLocationMovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.StockLocationMovementGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal)) AndAlso row.Value(Fields.StockLocationMovementGrid_Columns.HasPickListID) Then StockLocationMovementGrid_ButtonClick(sender, "STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON", row)
            End With
        End Sub

#End Region

#Region " Other Screen Control "

        ''' <summary>
        ''' Clears the grid's cached item while the tally is raised. During that window the tab
        ''' refresh method skips its work, so any refresh triggered by the reset is suppressed. Once
        ''' the tally is lowered, the explicit refresh and RefreshState run once.
        ''' </summary>
        Public Sub StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.TabFilterEventTally.Increment()
                    StockLocationMovement_HandlingUnitStockCageGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()
                    _cfg.BusinessLogic.RefreshGrids_StockLocationMovement_HandlingUnitStockCageTab(sender, e)
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Any toggle marks the binder dirty before permissions are recalculated. This ensures the
        ''' dirty-state lock engages even if nothing else changed.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " Permissions and State "

        ''' <summary>
        ''' Handles the modal lock for unsaved edits and then the Save and Cancel availability.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
            ' A Static local in an instance method keeps its value per instance between calls. It
            ' starts as False, so the first call on a clean screen changes no modal settings.
            Static lastIsDirty As Boolean
            Dim screenPermissionType As Security.PermissionType
            Dim buttonPermissionType As Security.PermissionType
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True
                ' The application-wide changes run only when the dirty flag flips. Going dirty
                ' makes the main form modal: other windows, both menus and every tab except Main
                ' are hidden, and Print and Move are disabled. Going clean restores them all to
                ' Enabled.
                If isDirty <> lastIsDirty Then
                    lastIsDirty = isDirty
                    App.MainForm.IsModal = isDirty
                    If isDirty Then
                        screenPermissionType = Security.PermissionType.Hidden
                        buttonPermissionType = Security.PermissionType.Disabled
                    Else
                        screenPermissionType = Security.PermissionType.Enabled
                        buttonPermissionType = Security.PermissionType.Enabled
                    End If
                    App.MainForm.SetNonActiveWindows(screenPermissionType)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenPermissionType
                    SetScreenTabModalPermissionType("Main", screenPermissionType)
                    .PrintLabelButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                    .Main_EditStockLocation_MoveButton.ControlPermissions.ModalPermissionType = buttonPermissionType
                End If
                ' isValid is fixed at True here, so Save is enabled exactly when the binder is
                ' dirty.
                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If
                ' Cancel stays enabled for a new record (no StockLocationID) even when clean. This
                ' leaves a way to close the unsaved screen.
                If isDirty OrElse Not .StockLocationID.HasValue Then
                    .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If
            End With
        End Sub

        ''' <summary>
        ''' Applies one modal permission to every tab whose key differs from excludeScreenTab.
        ''' Passing "Main" therefore changes the three child tabs and leaves the Main tab usable.
        ''' The keys are plain strings and must match these literals exactly.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As Security.PermissionType)
            With _cfg.Fields
                If excludeScreenTab <> "Main" Then
                    .MainTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "StockLocation_StockCageByHandlingUnit" Then
                    .StockLocation_StockCageByHandlingUnitTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "StockLocationMovement_HandlingUnitStockCage" Then
                    .StockLocationMovement_HandlingUnitStockCageTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "StockLocationMovement_HandlingUnit" Then
                    .StockLocationMovement_HandlingUnitTab.ControlPermissions.ModalPermissionType = permissionType
                End If
            End With
        End Sub

        ''' <summary>
        ''' Add is true when no StockLocationID is loaded, meaning a new record. The second flag is
        ''' its opposite. The third comes from matching PrevIsActive exactly against False.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Not .StockLocationID.HasValue, .StockLocationID.HasValue, GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(.PrevIsActive, False))
            End With
        End Function

        ''' <summary>
        ''' Follows a reset, set, apply cycle. Every affected control's state permission is reset
        ''' first, then tightened from the current State, and only then applied. Skipping the reset
        ''' would let a restriction from an earlier state persist.
        ''' </summary>
        Public Sub RefreshState()
            Try
                ' Skipped entirely during a tab filter refresh, so _currentState also keeps its
                ' previous value then.
                If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
                With _cfg.Fields
                    _currentState = GetState()

                    .MainTab.ControlPermissions.ResetState()
                    .StockLocation_StockCageByHandlingUnitTab.ControlPermissions.ResetState()
                    .StockLocationMovement_HandlingUnitStockCageTab.ControlPermissions.ResetState()
                    .StockLocationMovement_HandlingUnitTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StockLocation_StockCageByHandlingUnitTab.Name Then
                        .StockLocation_StockCageByHandlingUnitTab.ControlPermissions.ResetState()
                    End If
                    If .Tabs.SelectedTab = .StockLocationMovement_HandlingUnitStockCageTab.Name Then
                        .StockLocationMovement_HandlingUnitStockCageTab.ControlPermissions.ResetState()
                    End If
                    If .Tabs.SelectedTab = .StockLocationMovement_HandlingUnitTab.Name Then
                        .StockLocationMovement_HandlingUnitTab.ControlPermissions.ResetState()
                    End If
                    .IsActiveCheckBox.ControlPermissions.ResetState()
                    .PrintLabelButton.ControlPermissions.ResetState()
                    .Main_EditStockLocation_MoveButton.ControlPermissions.ResetState()

                    ' When NotPrevIsActive holds, the IsActive checkbox is hidden, and further
                    ' down the Move button is disabled as well.
                    If _currentState.NotPrevIsActive Then
                        .IsActiveCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If
                    ' For a new record the three child tabs, Print and Move are disabled. If the
                    ' selected tab has just become disabled, the default tab is selected instead,
                    ' so the user is not left on a locked tab.
                    If _currentState.Add Then
                        .StockLocation_StockCageByHandlingUnitTab.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                        If .Tabs.SelectedTab = .StockLocation_StockCageByHandlingUnitTab.Name Then
                            .Tabs.SelectDefaultTab(False)
                        End If
                    End If
                    If _currentState.Add Then
                        .StockLocationMovement_HandlingUnitStockCageTab.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                        If .Tabs.SelectedTab = .StockLocationMovement_HandlingUnitStockCageTab.Name Then
                            .Tabs.SelectDefaultTab(False)
                        End If
                    End If
                    If _currentState.Add Then
                        .StockLocationMovement_HandlingUnitTab.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                        If .Tabs.SelectedTab = .StockLocationMovement_HandlingUnitTab.Name Then
                            .Tabs.SelectDefaultTab(False)
                        End If
                    End If
                    If _currentState.Add Then
                        .PrintLabelButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If
                    If _currentState.Add Then
                        .Main_EditStockLocation_MoveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If
                    If _currentState.NotPrevIsActive Then
                        .Main_EditStockLocation_MoveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If

                    ' The collected permission types take effect only through these Apply calls,
                    ' which run after all state rules have been set.
                    .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                    .PrintLabelButton.ControlPermissions.ApplyPermissionType()
                    .Main_EditStockLocation_MoveButton.ControlPermissions.ApplyPermissionType()
                    .MainTab.ControlPermissions.ApplyPermissionType()
                    .StockLocation_StockCageByHandlingUnitTab.ControlPermissions.ApplyPermissionType()
                    .StockLocationMovement_HandlingUnitStockCageTab.ControlPermissions.ApplyPermissionType()
                    .StockLocationMovement_HandlingUnitTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StockLocation_StockCageByHandlingUnitTab.Name Then
                        .StockLocation_StockCageByHandlingUnitTab.ControlPermissions.ApplyPermissionType()
                    End If
                    If .Tabs.SelectedTab = .StockLocationMovement_HandlingUnitStockCageTab.Name Then
                        .StockLocationMovement_HandlingUnitStockCageTab.ControlPermissions.ApplyPermissionType()
                    End If
                    If .Tabs.SelectedTab = .StockLocationMovement_HandlingUnitTab.Name Then
                        .StockLocationMovement_HandlingUnitTab.ControlPermissions.ApplyPermissionType()
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The permission check keeps the Alt+S path from saving a disabled form. Main_PreSave must
        ''' succeed before Main_Save is attempted. The screen is reloaded only after a successful
        ''' save.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim isValid As Boolean = True
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then
                ' And does not short-circuit, so Main_Save runs regardless of isValid, which is
                ' always True here.
                If _cfg.DataBinder.Main_Save() And isValid Then
                    _cfg.Refresh()
                End If
            End If
        End Sub

        ''' <summary>
        ''' For a new record nothing exists to reload. The dirty flag is cleared and permissions
        ''' recalculated, which releases the application-wide modal lock, and then the screen
        ''' closes. For an existing record, Refresh reloads it, discarding edits.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            If Not _cfg.Fields.StockLocationID.HasValue Then
                _cfg.DataBinder.IsDirty = False
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Cancel)
                RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
            Else
                _cfg.Refresh()
            End If
        End Sub

        ''' <summary>
        ''' For a loaded record, each child tab caption shows its count from the cached screen data;
        ''' for example a stock cage count of 3 gives "Stock Cages (3)". A new record gets bare
        ''' captions, since it has no counts yet.
        ''' </summary>
        Friend Sub ApplyTabCount()
            With _cfg.Fields
                If .StockLocationID.HasValue Then
                    .Tabs.SetCaption("StockLocation_StockCageByHandlingUnit", "Stock Cages (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.STOCKCAGECOUNT, True) & ")")
                    .Tabs.SetCaption("StockLocationMovement_HandlingUnitStockCage", "Stock Cage Movements (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.STOCKCAGEMOVEMENTCOUNT, True) & ")")
                    .Tabs.SetCaption("StockLocationMovement_HandlingUnit", "Handling Unit Movements (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.HANDLINGUNITMOVEMENTCOUNT, True) & ")")
                Else
                    .Tabs.SetCaption("StockLocation_StockCageByHandlingUnit", "Stock Cages")
                    .Tabs.SetCaption("StockLocationMovement_HandlingUnitStockCage", "Stock Cage Movements")
                    .Tabs.SetCaption("StockLocationMovement_HandlingUnit", "Handling Unit Movements")
                End If
            End With
        End Sub

#End Region

    End Class

End Namespace
