' Works out which controls on the stocktake details screen are shown, read-only or hidden, using
' one state snapshot from GetState. RefreshState works in three phases against _cfg.Fields. It
' first resets every tracked control's permissions, then assigns a StatePermissionType wherever a
' state condition holds, and finally applies the stored types to the controls. Several rules can
' target the same control, so the last matching assignment in source order is the one that gets
' applied. Tab-specific save buttons are reset and applied only while their tab is selected. Any
' error is passed to _cfg.SetAbortAndClose, and the Finally block hands the screen to the main
' form when the abort flag is set.
Imports RalnoRo.ReportWrapper
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures
Imports Telerik.WinControls

Namespace Stocktake.Details

    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Takes no arguments and returns nothing. Its inputs are the GetState snapshot and the
        ''' currently selected tab, and its only output is the permission state written onto the
        ''' controls in _cfg.Fields.
        ''' </summary>
        Public Sub RefreshState()

            ' Everything runs inside the Try, GetState included, so a failure at any step ends in
            ' SetAbortAndClose instead of reaching the caller directly.
            Try
                ' While a tab filter refresh is under way, the method returns at once and leaves
                ' every control and _currentState as they were. The Finally block still runs on
                ' this early return, so an abort flag that is already set is still reported.
                If _cfg.IsScreenTabFilterRefreshInProgress Then Return

                With _cfg.Fields

                    ' GetState is called once and its result is stored in _currentState rather
                    ' than a local, so the value remains after the method returns. Every rule
                    ' below reads this single snapshot instead of recomputing flags.
                    _currentState = GetState()

                    ' Phase one resets each tab before any rule runs, so a Hide or ReadOnly
                    ' assigned on an earlier refresh does not linger once its condition stops
                    ' holding. For example, a tab hidden during Add shows again on a refresh where
                    ' Add is false, unless some other rule hides it.
                    .MainTab.ControlPermissions.ResetState()

                    .StocktakeAssetAuditTab.ControlPermissions.ResetState()
                    .StocktakeStockLocationTab.ControlPermissions.ResetState()
                    .StocktakeStockLocation_StockCageTab.ControlPermissions.ResetState()
                    .StocktakeStockLocation_DispatchPalletTab.ControlPermissions.ResetState()
                    .StocktakeItemTab.ControlPermissions.ResetState()
                    .StocktakeAssetTab.ControlPermissions.ResetState()
                    .MovementTab.ControlPermissions.ResetState()
                    .StockLocationMovementTab.ControlPermissions.ResetState()

                    ' Save buttons are reset here, and applied later, only when their own tab is
                    ' the selected one. The save buttons of tabs not on screen keep whatever
                    ' permission they last had.
                    If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StocktakeAssetAuditTab.Name Then .StocktakeAssetAuditTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StocktakeStockLocationTab.Name Then .StocktakeStockLocationTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StocktakeStockLocationTab.Name Then .StocktakeStockLocationSaveButton.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .StocktakeStockLocation_StockCageTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .StocktakeStockLocation_StockCageSaveButton.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StocktakeStockLocation_DispatchPalletTab.Name Then .StocktakeStockLocation_DispatchPalletTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StocktakeStockLocation_DispatchPalletTab.Name Then .StocktakeStockLocation_DispatchPalletSaveButton.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StocktakeItemTab.Name Then .StocktakeItemTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StocktakeAssetTab.Name Then .StocktakeAssetTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .MovementTab.Name Then .MovementTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .StockLocationMovementTab.Name Then .StockLocationMovementTab.ControlPermissions.ResetState()


                    ' Header combo boxes and action buttons are reset unconditionally, whichever
                    ' tab is selected.
                    .ConsignmentClientIDComboBox.ControlPermissions.ResetState()
                    .LocationIDComboBox.ControlPermissions.ResetState()
                    .StockTakeTypeIDComboBox.ControlPermissions.ResetState()
                    .CompleteStocktakeButton.ControlPermissions.ResetState()
                    .Stocktake_CancelButton.ControlPermissions.ResetState()
                    .StocktakeAssetAudit_EditExcelImport_StocktakeAssetAuditButton.ControlPermissions.ResetState()
                    .StocktakeAssetAudit_EditStocktakeAssetAuditButton.ControlPermissions.ResetState()
                    .StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton.ControlPermissions.ResetState()
                    .StocktakeItem_EditStocktakeItemButton.ControlPermissions.ResetState()
                    .StocktakeItem_ExportStocktakeItemToExcelButton.ControlPermissions.ResetState()
                    .StocktakeAsset_EditStocktakeAssetButton.ControlPermissions.ResetState()
                    .StocktakeAsset_ExportStocktakeAssetToExcelButton.ControlPermissions.ResetState()
                    .Movement_ExportMovementToExcelButton.ControlPermissions.ResetState()
                    .StockLocationMovement_ExportStockLocationMovementToExcelButton.ControlPermissions.ResetState()


                    ' Every rule for a combo box assigns ReadOnly, so the outcome is the OR of its
                    ' conditions and their order does not matter. For example, in Add with a
                    ' stock-location stocktake type, only the stock-location rule fires. That
                    ' makes the client combo read-only, while the location and type combos keep
                    ' their reset state.
                    If _currentState.Edit Then .ConsignmentClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsCancelled Then .ConsignmentClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsComplete Then .ConsignmentClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.StockTakeTypeID_IsStockLocation Then .ConsignmentClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' The location combo is locked for Edit, for asset audits, and for cancelled
                    ' or complete stocktakes. Unlike the client combo, it is not locked by the
                    ' stock-location type.
                    If _currentState.Edit Then .LocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsAssetAudit Then .LocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsCancelled Then .LocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsComplete Then .LocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' The stocktake type combo stays editable only when none of Edit, cancelled or
                    ' complete holds, as in Add.
                    If _currentState.Edit Then .StockTakeTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsCancelled Then .StockTakeTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsComplete Then .StockTakeTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' While adding, every tab except the main tab is hidden. If the hidden tab is
                    ' the one currently selected, SelectDefaultTab(False) is called to change the
                    ' selection.
                    If _currentState.Add Then
                        .StocktakeAssetAuditTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeAssetAuditTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    If _currentState.Add Then
                        .StocktakeStockLocationTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeStockLocationTab.Name Then .Tabs.SelectDefaultTab(False)
                        ' The selected tab is checked again after SelectDefaultTab. The save
                        ' button is hidden only if the selection is still on this tab after that
                        ' call.
                        If .Tabs.SelectedTab = .StocktakeStockLocationTab.Name Then .StocktakeStockLocationSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    End If

                    ' The stock cage and dispatch pallet tabs are hidden in Add as well. Every
                    ' rule after this that touches them also assigns Hide, except the cancelled
                    ' and complete rules, which assign ReadOnly to the stock cage tab.
                    If _currentState.Add Then
                        .StocktakeStockLocation_StockCageTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .Tabs.SelectDefaultTab(False)
                        If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .StocktakeStockLocation_StockCageSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    End If

                    If _currentState.Add Then
                        .StocktakeStockLocation_DispatchPalletTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeStockLocation_DispatchPalletTab.Name Then .Tabs.SelectDefaultTab(False)
                        If .Tabs.SelectedTab = .StocktakeStockLocation_DispatchPalletTab.Name Then .StocktakeStockLocation_DispatchPalletSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    End If

                    If _currentState.Add Then
                        .StocktakeItemTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeItemTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    If _currentState.Add Then
                        .StocktakeAssetTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeAssetTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    If _currentState.Add Then
                        .MovementTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .MovementTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    If _currentState.Add Then
                        .StockLocationMovementTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StockLocationMovementTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    ' For an asset audit that has no asset audit record, the stock cage tab is
                    ' hidden. Its save button is also hidden if the selection stayed on that tab.
                    If _currentState.IsAssetAuditAndHasNoStocktakeAssetAudit Then
                        .StocktakeStockLocation_StockCageTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .Tabs.SelectDefaultTab(False)
                        If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .StocktakeStockLocation_StockCageSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    End If

                    ' A cancelled stocktake makes the main, stock location and stock cage tabs
                    ' read-only, along with the save button of whichever of them is selected.
                    ' These rules change only the type and do not move the selection.
                    If _currentState.IsCancelled Then
                        .MainTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                        If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsCancelled Then
                        .StocktakeStockLocationTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                        If .Tabs.SelectedTab = .StocktakeStockLocationTab.Name Then .StocktakeStockLocationSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    ' This ReadOnly comes after the earlier Hide rules for the stock cage tab. So
                    ' a cancelled asset audit with no asset audit record ends with that tab
                    ' ReadOnly rather than hidden, unless a later Hide rule such as the re-sort
                    ' one below overrides it again.
                    If _currentState.IsCancelled Then
                        .StocktakeStockLocation_StockCageTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                        If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .StocktakeStockLocation_StockCageSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' Completed stocktakes get the same read-only treatment as cancelled ones. If
                    ' both flags are set, the outcome is the same, because both assign ReadOnly.
                    If _currentState.IsComplete Then
                        .MainTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                        If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsComplete Then
                        .StocktakeStockLocationTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                        If .Tabs.SelectedTab = .StocktakeStockLocationTab.Name Then .StocktakeStockLocationSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsComplete Then
                        .StocktakeStockLocation_StockCageTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                        If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .StocktakeStockLocation_StockCageSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' This Hide runs after the cancelled and complete rules. So for a dispatch
                    ' pallet re-sort stocktake, the stock cage tab ends hidden even when it was
                    ' just made read-only.
                    If _currentState.IsDispatchPalletAssetWithReSort Then
                        .StocktakeStockLocation_StockCageTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .Tabs.SelectDefaultTab(False)
                        If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .StocktakeStockLocation_StockCageSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    End If

                    ' The asset audit tab is hidden for any stocktake the state does not mark as
                    ' an asset audit. This also covers the Add case above, so in Add the tab would
                    ' be hidden by either rule.
                    If _currentState.IsNotAssetAudit Then
                        .StocktakeAssetAuditTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeAssetAuditTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    ' The dispatch pallet tab and, if still selected, its save button are kept
                    ' only for dispatch pallet re-sort stocktakes.
                    ' IsNotDispatchPalletAssetWithReSort is a separate flag from GetState and is
                    ' not derived here from its positive counterpart.
                    If _currentState.IsNotDispatchPalletAssetWithReSort Then
                        .StocktakeStockLocation_DispatchPalletTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeStockLocation_DispatchPalletTab.Name Then .Tabs.SelectDefaultTab(False)
                        If .Tabs.SelectedTab = .StocktakeStockLocation_DispatchPalletTab.Name Then .StocktakeStockLocation_DispatchPalletSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    End If

                    ' Stocktakes that are not of the stock location kind lose the stock location
                    ' tab. For them, this later Hide overrides the ReadOnly that the cancelled or
                    ' complete rules gave that tab.
                    If _currentState.IsNotStockLocation Then
                        .StocktakeStockLocationTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeStockLocationTab.Name Then .Tabs.SelectDefaultTab(False)
                        If .Tabs.SelectedTab = .StocktakeStockLocationTab.Name Then .StocktakeStockLocationSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    End If

                    ' The item and stock location movement tabs are hidden under the same
                    ' condition, so they are shown only for stock location stocktakes.
                    If _currentState.IsNotStockLocation Then
                        .StocktakeItemTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeItemTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    If _currentState.IsNotStockLocation Then
                        .StockLocationMovementTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StockLocationMovementTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    ' A stock-location stocktake type hides the stock cage, asset and movement
                    ' tabs, the reverse of the IsNotStockLocation rules above. For the stock cage
                    ' tab, this Hide also overrides any ReadOnly set by the cancelled or complete
                    ' rules.
                    If _currentState.StockTakeTypeID_IsStockLocation Then
                        .StocktakeStockLocation_StockCageTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .Tabs.SelectDefaultTab(False)
                        If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .StocktakeStockLocation_StockCageSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    End If

                    If _currentState.StockTakeTypeID_IsStockLocation Then
                        .StocktakeAssetTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeAssetTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    If _currentState.StockTakeTypeID_IsStockLocation Then
                        .MovementTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .MovementTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    ' Tabs with no rows behind them are hidden: each movement tab when its own
                    ' movement count is zero.
                    If _currentState.ZeroMovementCount Then
                        .MovementTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .MovementTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    If _currentState.ZeroStockLocationMovementCount Then
                        .StockLocationMovementTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StockLocationMovementTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    ' The item and asset tabs are hidden when there are no stocktake stock
                    ' locations. For example, an Edit-state stock location stocktake with zero
                    ' stocktake stock locations hides the item and asset tabs and the complete
                    ' button. Its stock location tab stays visible, because IsNotStockLocation is
                    ' false.
                    If _currentState.ZeroStocktakeStockLocationCount Then
                        .StocktakeItemTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeItemTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    If _currentState.ZeroStocktakeStockLocationCount Then
                        .StocktakeAssetTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                        If .Tabs.SelectedTab = .StocktakeAssetTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    ' The complete button is hidden while adding, once cancelled or complete, or
                    ' when there are no stocktake stock locations.
                    If _currentState.Add Then .CompleteStocktakeButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.IsCancelled Then .CompleteStocktakeButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.IsComplete Then .CompleteStocktakeButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.ZeroStocktakeStockLocationCount Then .CompleteStocktakeButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    ' The cancel button is hidden while adding, once complete, or as soon as the
                    ' total stocktake asset or item count is above zero. No rule hides it for an
                    ' already cancelled stocktake.
                    If _currentState.Add Then .Stocktake_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.IsComplete Then .Stocktake_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.TotalStocktakeAssetCount_GreaterThanZero Then .Stocktake_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.TotalStocktakeItemCount_GreaterThanZero Then .Stocktake_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    ' The asset audit import and edit buttons work as a pair. With an import
                    ' present, the import button is hidden and the edit button shown. With neither
                    ' an audit nor an import, the import button is shown and the edit button
                    ' hidden.
                    If _currentState.HasStocktakeAssetAudit Then .StocktakeAssetAudit_EditExcelImport_StocktakeAssetAuditButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.HasStocktakeAssetAuditImport Then .StocktakeAssetAudit_EditExcelImport_StocktakeAssetAuditButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.HasNoStocktakeAssetAuditImport Then .StocktakeAssetAudit_EditStocktakeAssetAuditButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    ' The view stocktake stock location button on the stock cage tab is hidden for
                    ' asset audits and for cancelled or complete stocktakes.
                    If _currentState.IsAssetAudit Then .StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.IsCancelled Then .StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.IsComplete Then .StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    ' Item editing is blocked when the whole stocktake is cancelled or complete,
                    ' and also when the stock location chosen in the item tab's filter is itself
                    ' complete. The asset edit button checks only its own filter's completion.
                    If _currentState.IsCancelled Then .StocktakeItem_EditStocktakeItemButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.IsComplete Then .StocktakeItem_EditStocktakeItemButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.StocktakeItem_StocktakeStockLocationIDFilter_IsComplete Then .StocktakeItem_EditStocktakeItemButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    ' Each export-to-Excel button is hidden when its grid has no data.
                    If _currentState.HasNoStocktakeItemGridData Then .StocktakeItem_ExportStocktakeItemToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.StocktakeAsset_StocktakeStockLocationIDFilter_IsComplete Then .StocktakeAsset_EditStocktakeAssetButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.HasNoStocktakeAssetGridData Then .StocktakeAsset_ExportStocktakeAssetToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.HasNoMovementGridData Then .Movement_ExportMovementToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                    If _currentState.HasNoStockLocationMovementGridData Then .StockLocationMovement_ExportStockLocationMovementToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Hide


                    ' Phase three pushes the stored types to the controls only after all rules
                    ' have run, so each control receives only its final value.
                    .ConsignmentClientIDComboBox.ControlPermissions.ApplyPermissionType()
                    .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
                    .StockTakeTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CompleteStocktakeButton.ControlPermissions.ApplyPermissionType()
                    .Stocktake_CancelButton.ControlPermissions.ApplyPermissionType()
                    .StocktakeAssetAudit_EditExcelImport_StocktakeAssetAuditButton.ControlPermissions.ApplyPermissionType()
                    .StocktakeAssetAudit_EditStocktakeAssetAuditButton.ControlPermissions.ApplyPermissionType()
                    .StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton.ControlPermissions.ApplyPermissionType()
                    .StocktakeItem_EditStocktakeItemButton.ControlPermissions.ApplyPermissionType()
                    .StocktakeItem_ExportStocktakeItemToExcelButton.ControlPermissions.ApplyPermissionType()
                    .StocktakeAsset_EditStocktakeAssetButton.ControlPermissions.ApplyPermissionType()
                    .StocktakeAsset_ExportStocktakeAssetToExcelButton.ControlPermissions.ApplyPermissionType()
                    .Movement_ExportMovementToExcelButton.ControlPermissions.ApplyPermissionType()
                    .StockLocationMovement_ExportStockLocationMovementToExcelButton.ControlPermissions.ApplyPermissionType()


                    ' The tabs are applied after the header controls, and every tab is applied
                    ' whether it is selected or not.
                    .MainTab.ControlPermissions.ApplyPermissionType()
                    .StocktakeAssetAuditTab.ControlPermissions.ApplyPermissionType()
                    .StocktakeStockLocationTab.ControlPermissions.ApplyPermissionType()
                    .StocktakeStockLocation_StockCageTab.ControlPermissions.ApplyPermissionType()
                    .StocktakeStockLocation_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
                    .StocktakeItemTab.ControlPermissions.ApplyPermissionType()
                    .StocktakeAssetTab.ControlPermissions.ApplyPermissionType()
                    .MovementTab.ControlPermissions.ApplyPermissionType()
                    .StockLocationMovementTab.ControlPermissions.ApplyPermissionType()


                    ' Save buttons are applied only for the selected tab, matching the earlier
                    ' reset. When a tab is selected, the tab itself is applied a second time here.
                    If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StocktakeAssetAuditTab.Name Then .StocktakeAssetAuditTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StocktakeStockLocationTab.Name Then .StocktakeStockLocationTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StocktakeStockLocationTab.Name Then .StocktakeStockLocationSaveButton.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .StocktakeStockLocation_StockCageTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StocktakeStockLocation_StockCageTab.Name Then .StocktakeStockLocation_StockCageSaveButton.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StocktakeStockLocation_DispatchPalletTab.Name Then .StocktakeStockLocation_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StocktakeStockLocation_DispatchPalletTab.Name Then .StocktakeStockLocation_DispatchPalletSaveButton.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StocktakeItemTab.Name Then .StocktakeItemTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StocktakeAssetTab.Name Then .StocktakeAssetTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .MovementTab.Name Then .MovementTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .StockLocationMovementTab.Name Then .StockLocationMovementTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch tmpScreenDataException As ScreenDataException

                ' A ScreenDataException carries its own message, parameter text and user-facing
                ' message, and these are passed to SetAbortAndClose along with the exception. The
                ' last two arguments name the source file and method for the error report.
                _cfg.SetAbortAndClose(
                    tmpScreenDataException,
                    tmpScreenDataException.Message,
                    tmpScreenDataException.ParameterText,
                    tmpScreenDataException.UserErrorMessage,
                    Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "RefreshState")

            Catch ex As Exception

                ' Any other exception is passed without message texts. SetAbortAndClose then
                ' receives only the exception itself and the source location.
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "RefreshState")

            Finally

                ' The abort flag is read in Finally, so ScreenCriticalError on the main form is
                ' called whenever the flag is set on exit. This holds for any path that led here,
                ' including the early return at the top and a run with no exception.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

    End Class

End Namespace
