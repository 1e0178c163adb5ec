' Recomputes which controls and tabs on the dispatch order details screen are editable, read-only
' or hidden, based on a state snapshot taken from GetState. RefreshState works in three passes on
' the shared _cfg.Fields: it resets every control's permissions, assigns state-level permission
' types from the flags on _currentState, then applies the result to the controls. A restriction,
' once assigned in the second pass, is never lifted within the same call, so any one true flag is
' enough to make a control read-only or hidden. Failures are routed through _cfg.SetAbortAndClose,
' and MainForm.ScreenCriticalError runs whenever the abort flag is set.
Imports RalnoRo
Imports RalnoRo.WinForms.Base

Namespace DispatchOrder.Details

  Partial Public Class BusinessLogic


    ''' <summary>
    ''' Rebuilds all permission state from scratch on each call, so it can be called repeatedly. The
    ''' reset pass must run before the state pass: the state pass only ever assigns restrictions and
    ''' never clears them, so it relies on ResetState to drop restrictions left over from an earlier
    ''' call. The apply pass must run last, because assigning StatePermissionType alone only records
    ''' the value; ApplyPermissionType is what pushes it to the control.
    ''' </summary>
    Public Sub RefreshState()

      ' Exit Sub inside this Try still runs the Finally block, so the abort check at the end
      ' happens even when the refresh is skipped.
      Try

        ' Skips the whole refresh while a tab filter refresh is running, leaving every control's
        ' permissions as they were until a later call.
        If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

#Region "Reset Control Permissions"

        ' Every control and tab handled in the state and apply regions below is also reset here. A
        ' control that is assigned or applied without first being reset could keep a restriction
        ' from an earlier state.
        With _cfg.Fields

          ' Captures the state once so every rule below reads the same snapshot. The field is
          ' shared with the rest of the class, so it stays set after this method returns.
          _currentState = GetState()

          'reset control /tab permissions
          .MainTab.ControlPermissions.ResetState()
          .SalesOrderLineTab.ControlPermissions.ResetState()
          .DispatchOrderStockLocation_StockCageTab.ControlPermissions.ResetState()
          .StockLocation_DispatchPalletTab.ControlPermissions.ResetState()
          .DispatchLoadOrderTab.ControlPermissions.ResetState()
          .DispatchOrderFileTab.ControlPermissions.ResetState()

          ' After the unconditional resets above, the tab that is currently selected is reset a
          ' second time. Tab-specific buttons are also reset only while their own tab is selected.
          If .Tabs.SelectedTab = .MainTab.Name Then

            .MainTab.ControlPermissions.ResetState()

          End If

          ' The main save button is only reset, restricted and applied while the main tab is
          ' selected, so switching tabs leaves its last permission in place until the main tab is
          ' selected again.
          If .Tabs.SelectedTab = .MainTab.Name Then

            .MainSaveButton.ControlPermissions.ResetState()

          End If

          If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then

            .SalesOrderLineTab.ControlPermissions.ResetState()

          End If

          If .Tabs.SelectedTab = .DispatchOrderStockLocation_StockCageTab.Name Then

            .DispatchOrderStockLocation_StockCageTab.ControlPermissions.ResetState()

          End If

          If .Tabs.SelectedTab = .StockLocation_DispatchPalletTab.Name Then

            .StockLocation_DispatchPalletTab.ControlPermissions.ResetState()

          End If

          If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then

            .DispatchLoadOrderTab.ControlPermissions.ResetState()

          End If

          If .Tabs.SelectedTab = .DispatchOrderFileTab.Name Then

            .DispatchOrderFileTab.ControlPermissions.ResetState()

          End If

          ' The file tab's save button follows the same pattern as the main save button and is
          ' reset only while the file tab is selected.
          If .Tabs.SelectedTab = .DispatchOrderFileTab.Name Then

            .DispatchOrderFileSaveButton.ControlPermissions.ResetState()

          End If

          'reset control permissions
          .ClientPORefTextBox.ControlPermissions.ResetState()
          ' The field-level and button-level controls below are reset regardless of the selected
          ' tab, matching the list that the apply region pushes out later.
          .ConsignmentClientIDComboBox.ControlPermissions.ResetState()
          .DispatchOrderPriorityIDComboBox.ControlPermissions.ResetState()
          .DispatchOrderTypeIDComboBox.ControlPermissions.ResetState()
          .DispatchToClientIDComboBox.ControlPermissions.ResetState()
          .IsRepatriationCheckBox.ControlPermissions.ResetState()
          .IsSpecifiedSerialNoCheckBox.ControlPermissions.ResetState()
          .NotesTextBox.ControlPermissions.ResetState()
          .OwnerClientIDComboBox.ControlPermissions.ResetState()
          .DispatchToAddressIDComboBox.ControlPermissions.ResetState()
          .DispatchOrder_CompleteButton.ControlPermissions.ResetState()
          .DispatchOrder_CancelButton.ControlPermissions.ResetState()
          .AddFileRefButton.ControlPermissions.ResetState()
          .EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.ResetState()
          .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.ResetState()
          .EditDispatchOrder_ProcessingButton.ControlPermissions.ResetState()
          .ExportDispatchOrderReportButton.ControlPermissions.ResetState()
          .Main_EditDispatchOrder_AvailableToProcessButton.ControlPermissions.ResetState()
          .Main_ViewMovementButton.ControlPermissions.ResetState()
          .Main_EditAddressButton.ControlPermissions.ResetState()
          .Main_AddDispatchOrderAssetTypeButton.ControlPermissions.ResetState()
          .SalesOrderLine_ExportDispatchOrder_AssetButton.ControlPermissions.ResetState()
          .SalesOrderLine_EditExcelImport_DispatchOrderButton.ControlPermissions.ResetState()
          .SalesOrderLine_EditDispatchOrderImportButton.ControlPermissions.ResetState()
          .SalesOrderLine_EditExcelImport_UndoDispatchApprovalButton.ControlPermissions.ResetState()
          .SalesOrderLine_EditUndoDispatchApprovalImportButton.ControlPermissions.ResetState()
          .DispatchOrderStockLocation_StockCage_ExportDispatchOrderStockLocation_StockCageReportButton.ControlPermissions.ResetState()
          .StockLocation_DispatchPallet_AddStockLocation_DispatchPalletButton.ControlPermissions.ResetState()
          .StockLocation_DispatchPallet_PrintAllLabelsButton.ControlPermissions.ResetState()
          .StockLocation_DispatchPallet_ExportDispatchPalletsToExcelButton.ControlPermissions.ResetState()

        End With

#End Region

#Region "State Level Controls"

        ' Each rule below is an independent If, so for any control the checks combine as a logical
        ' OR. For example, with Edit true and IsCancelled false, ConsignmentClientIDComboBox still
        ' becomes App_ReadOnly through the Edit rule alone. Because the same control is only ever
        ' given one value here (either App_ReadOnly or Hidden), the order of rules for that
        ' control does not change the outcome.
        With _cfg.Fields

          'set state level control permissions
          If _currentState.DispatchedAssetCount_GreaterThanZero Then

            ' The client PO reference becomes read-only once any asset has been dispatched or the
            ' order is cancelled. If neither flag is set, it keeps whatever ResetState left.
            .ClientPORefTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.IsCancelled Then

            .ClientPORefTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          ' Edit locks the consignment, dispatch-to client, repatriation and owner client fields,
          ' so these can be chosen only before the order is first saved.
          If _currentState.Edit Then

            .ConsignmentClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.IsCancelled Then

            .ConsignmentClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.IsCancelled Then

            .DispatchOrderPriorityIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          ' Priority and type stay editable while the order is open. They lock once it is either
          ' cancelled or complete.
          If _currentState.IsComplete Then

            .DispatchOrderPriorityIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.IsCancelled Then

            .DispatchOrderTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.IsComplete Then

            .DispatchOrderTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          ' The dispatch address locks under the same two flags as the PO reference. The address
          ' edit button further down is hidden under the same dispatched-asset rule.
          If _currentState.DispatchedAssetCount_GreaterThanZero Then

            .DispatchToAddressIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.IsCancelled Then

            .DispatchToAddressIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.Edit Then

            .DispatchToClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.IsCancelled Then

            .DispatchToClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.Edit Then

            .IsRepatriationCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.IsCancelled Then

            .IsRepatriationCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          ' The specified-serial-number checkbox is locked under three independent conditions. For
          ' example, an uncancelled order with a consignment client but a total asset count above
          ' zero is still locked by the third rule alone.
          If _currentState.HasNoConsignmentClientID Then

            .IsSpecifiedSerialNoCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.IsCancelled Then

            .IsSpecifiedSerialNoCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.TotalAssetCount_GreaterThanZero Then

            .IsSpecifiedSerialNoCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.IsCancelled Then

            .NotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.Edit Then

            .OwnerClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          If _currentState.IsCancelled Then

            .OwnerClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          ' Besides Edit and IsCancelled, the owner client is read-only whenever the order is not
          ' a repatriation. In Add mode it is therefore editable only when the repatriation box is
          ' set.
          If _currentState.IsNotRepatriation Then

            .OwnerClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          ' In Add mode, every tab except the main tab is hidden. Each block also moves the
          ' selection to the default tab if the hidden tab is currently selected, so the user is
          ' not left viewing a tab that is being hidden.
          If _currentState.Add Then

            .SalesOrderLineTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

            ' SelectDefaultTab is called with False. The same pattern repeats for each tab hidden
            ' in this region.
            If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .Tabs.SelectDefaultTab(False)

          End If
          If _currentState.Add Then

            .DispatchOrderStockLocation_StockCageTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

            If .Tabs.SelectedTab = .DispatchOrderStockLocation_StockCageTab.Name Then .Tabs.SelectDefaultTab(False)

          End If
          If _currentState.Add Then

            .StockLocation_DispatchPalletTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

            If .Tabs.SelectedTab = .StockLocation_DispatchPalletTab.Name Then .Tabs.SelectDefaultTab(False)

          End If
          If _currentState.Add Then

            .DispatchLoadOrderTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

            If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then .Tabs.SelectDefaultTab(False)

          End If
          ' The file tab block differs from the others because it also handles that tab's save
          ' button.
          If _currentState.Add Then

            .DispatchOrderFileTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

            If .Tabs.SelectedTab = .DispatchOrderFileTab.Name Then .Tabs.SelectDefaultTab(False)

            ' This check runs after the possible SelectDefaultTab call on the line above, so it
            ' sees the selection as that call leaves it. The button is marked Hidden here only if
            ' the file tab is still the selected tab at this point.
            If .Tabs.SelectedTab = .DispatchOrderFileTab.Name Then .DispatchOrderFileSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' A cancelled order hides only the sales order line tab. The other detail tabs stay
          ' visible, and the main tab becomes read-only below.
          If _currentState.IsCancelled Then

            .SalesOrderLineTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

            If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .Tabs.SelectDefaultTab(False)

          End If
          ' Making the main tab read-only on cancel is paired with making its save button
          ' read-only. The button rule is gated on the main tab being selected, matching how that
          ' button is reset and applied.
          If _currentState.IsCancelled Then

            .MainTab.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

            If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.App_ReadOnly

          End If
          ' The complete button is hidden by any of six flags. For example, an existing,
          ' uncancelled order that is not single and has assets is still hidden if
          ' HasDispatchOrderImport is true, through the rule just after this one. Only when all
          ' six are false does the button keep its reset permission.
          If _currentState.Add Then

            .DispatchOrder_CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.HasDispatchOrderImport Then

            .DispatchOrder_CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.HasUndoDispatchApprovalImport Then

            .DispatchOrder_CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsCancelled Then

            .DispatchOrder_CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' IsSingle hides only the complete button among the rules in this region. No other
          ' control checks it here.
          If _currentState.IsSingle Then

            .DispatchOrder_CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' ZeroTotalAssetCount hides both the complete button and the available-to-process button
          ' further down, so neither is offered for an order with no assets.
          If _currentState.ZeroTotalAssetCount Then

            .DispatchOrder_CompleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' The cancel, add-file-reference, dispatch approval, undo approval and processing
          ' buttons all share the Add, IsCancelled and IsComplete rules. Some of them add one
          ' extra condition of their own.
          If _currentState.Add Then

            .DispatchOrder_CancelButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsCancelled Then

            .DispatchOrder_CancelButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .DispatchOrder_CancelButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.Add Then

            .AddFileRefButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsCancelled Then

            .AddFileRefButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .AddFileRefButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.Add Then

            .EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsCancelled Then

            .EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' In addition to the shared rules, dispatch approval is hidden when both parts of the
          ' combined flag hold. The undo approval button that follows has no such extra rule.
          If _currentState.IsNotSpecifiedSerialNoAndZeroMaxAssetCount Then

            .EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.Add Then

            .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsCancelled Then

            .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.Add Then

            .EditDispatchOrder_ProcessingButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsCancelled Then

            .EditDispatchOrder_ProcessingButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .EditDispatchOrder_ProcessingButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' The processing button also needs the order to be available to process. This flag is
          ' the only condition that separates its visibility from the approval buttons.
          If _currentState.IsNotAvailableToProcess Then

            .EditDispatchOrder_ProcessingButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' The report export button is hidden only for Add and IsCancelled, so unlike most action
          ' buttons it remains visible on a completed order.
          If _currentState.Add Then

            .ExportDispatchOrderReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsCancelled Then

            .ExportDispatchOrderReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.Add Then

            .Main_EditDispatchOrder_AvailableToProcessButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsCancelled Then

            .Main_EditDispatchOrder_AvailableToProcessButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .Main_EditDispatchOrder_AvailableToProcessButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' The available-to-process button is hidden by four flags; an order with zero assets
          ' never shows it, even when it is otherwise open.
          If _currentState.ZeroTotalAssetCount Then

            .Main_EditDispatchOrder_AvailableToProcessButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.Add Then

            .Main_ViewMovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' The movement view button is hidden in Add mode or when there is no movement, and it
          ' ignores cancelled and complete status.
          If _currentState.HasNoMovement Then

            .Main_ViewMovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.Add Then

            .Main_EditAddressButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' The address edit button is hidden once any asset has been dispatched, mirroring the
          ' read-only rule on the dispatch address combo box.
          If _currentState.DispatchedAssetCount_GreaterThanZero Then

            .Main_EditAddressButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsCancelled Then

            .Main_EditAddressButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .Main_EditAddressButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' There is no Add rule for this button, so it stays visible on a new order unless the
          ' order is in specified-serial-number mode.
          If _currentState.IsCancelled Then

            .Main_AddDispatchOrderAssetTypeButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .Main_AddDispatchOrderAssetTypeButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsSpecifiedSerialNo Then

            .Main_AddDispatchOrderAssetTypeButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' Export buttons on the grid tabs are hidden only when their grid has no data, so they
          ' do not depend on cancelled or complete status.
          If _currentState.HasNoSalesOrderLineGridData Then

            .SalesOrderLine_ExportDispatchOrder_AssetButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' The import buttons come in start and edit pairs that hide under opposite flags. With
          ' HasDispatchOrderImport true, the start button is hidden and the edit button stays
          ' shown, unless either is also hidden by IsComplete or IsNotSpecifiedSerialNo.
          If _currentState.HasDispatchOrderImport Then

            .SalesOrderLine_EditExcelImport_DispatchOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .SalesOrderLine_EditExcelImport_DispatchOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsNotSpecifiedSerialNo Then

            .SalesOrderLine_EditExcelImport_DispatchOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' The edit-import button is hidden when there is no import, the complete counterpart to
          ' the start button's rule above.
          If _currentState.HasNoDispatchOrderImport Then

            .SalesOrderLine_EditDispatchOrderImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .SalesOrderLine_EditDispatchOrderImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsNotSpecifiedSerialNo Then

            .SalesOrderLine_EditDispatchOrderImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' The undo approval import pair follows the same opposite-flag pattern but has no
          ' serial-number rule. Its visibility therefore depends only on the import flags and
          ' IsComplete.
          If _currentState.HasUndoDispatchApprovalImport Then

            .SalesOrderLine_EditExcelImport_UndoDispatchApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .SalesOrderLine_EditExcelImport_UndoDispatchApprovalButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.HasNoUndoDispatchApprovalImport Then

            .SalesOrderLine_EditUndoDispatchApprovalImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .SalesOrderLine_EditUndoDispatchApprovalImportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' This stock cage report export button has a single rule, based on whether its grid has
          ' data.
          If _currentState.HasNoDispatchOrderStockLocation_StockCageGridData Then

            .DispatchOrderStockLocation_StockCage_ExportDispatchOrderStockLocation_StockCageReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' Adding a dispatch pallet is blocked once the order is cancelled or complete. Nothing
          ' else in this region affects this button.
          If _currentState.IsCancelled Then

            .StockLocation_DispatchPallet_AddStockLocation_DispatchPalletButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .StockLocation_DispatchPallet_AddStockLocation_DispatchPalletButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' Print-all-labels is hidden if there is no active pallet, the order is complete, or the
          ' pallet count is zero. All three must be false for it to show.
          If _currentState.HasNoActiveDispatchPallet Then

            .StockLocation_DispatchPallet_PrintAllLabelsButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.IsComplete Then

            .StockLocation_DispatchPallet_PrintAllLabelsButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          If _currentState.ZeroStockLocation_DispatchPalletCount Then

            .StockLocation_DispatchPallet_PrintAllLabelsButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If
          ' The pallet export button depends only on the pallet grid having data.
          If _currentState.HasNoStockLocation_DispatchPalletGridData Then

            .StockLocation_DispatchPallet_ExportDispatchPalletsToExcelButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          End If

        End With

#End Region

#Region "Apply Permissions To Controls"

        ' Applies the permission types assigned above to the actual controls. The controls are
        ' applied before the tabs, and the selected tab and its save button are applied last.
        With _cfg.Fields

          'apply control permissions
          .ClientPORefTextBox.ControlPermissions.ApplyPermissionType()
          ' Every control reset in the first region is applied here. A control added to the state
          ' rules must appear in both the reset list and this list, or its new permission type is
          ' never pushed to it.
          .ConsignmentClientIDComboBox.ControlPermissions.ApplyPermissionType()
          .DispatchOrderPriorityIDComboBox.ControlPermissions.ApplyPermissionType()
          .DispatchOrderTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .DispatchToClientIDComboBox.ControlPermissions.ApplyPermissionType()
          .IsRepatriationCheckBox.ControlPermissions.ApplyPermissionType()
          .IsSpecifiedSerialNoCheckBox.ControlPermissions.ApplyPermissionType()
          .NotesTextBox.ControlPermissions.ApplyPermissionType()
          .OwnerClientIDComboBox.ControlPermissions.ApplyPermissionType()
          .DispatchToAddressIDComboBox.ControlPermissions.ApplyPermissionType()
          .DispatchOrder_CompleteButton.ControlPermissions.ApplyPermissionType()
          .DispatchOrder_CancelButton.ControlPermissions.ApplyPermissionType()
          .AddFileRefButton.ControlPermissions.ApplyPermissionType()
          .EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.ApplyPermissionType()
          .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.ApplyPermissionType()
          .EditDispatchOrder_ProcessingButton.ControlPermissions.ApplyPermissionType()
          .ExportDispatchOrderReportButton.ControlPermissions.ApplyPermissionType()
          .Main_EditDispatchOrder_AvailableToProcessButton.ControlPermissions.ApplyPermissionType()
          .Main_ViewMovementButton.ControlPermissions.ApplyPermissionType()
          .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
          .Main_AddDispatchOrderAssetTypeButton.ControlPermissions.ApplyPermissionType()
          .SalesOrderLine_ExportDispatchOrder_AssetButton.ControlPermissions.ApplyPermissionType()
          .SalesOrderLine_EditExcelImport_DispatchOrderButton.ControlPermissions.ApplyPermissionType()
          .SalesOrderLine_EditDispatchOrderImportButton.ControlPermissions.ApplyPermissionType()
          .SalesOrderLine_EditExcelImport_UndoDispatchApprovalButton.ControlPermissions.ApplyPermissionType()
          .SalesOrderLine_EditUndoDispatchApprovalImportButton.ControlPermissions.ApplyPermissionType()
          .DispatchOrderStockLocation_StockCage_ExportDispatchOrderStockLocation_StockCageReportButton.ControlPermissions.ApplyPermissionType()
          .StockLocation_DispatchPallet_AddStockLocation_DispatchPalletButton.ControlPermissions.ApplyPermissionType()
          .StockLocation_DispatchPallet_PrintAllLabelsButton.ControlPermissions.ApplyPermissionType()
          .StockLocation_DispatchPallet_ExportDispatchPalletsToExcelButton.ControlPermissions.ApplyPermissionType()

          ' All six tabs are applied regardless of selection, so a tab hidden in Add mode or on
          ' cancel takes effect even when it is not selected.
          .MainTab.ControlPermissions.ApplyPermissionType()
          .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
          .DispatchOrderStockLocation_StockCageTab.ControlPermissions.ApplyPermissionType()
          .StockLocation_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
          .DispatchLoadOrderTab.ControlPermissions.ApplyPermissionType()
          .DispatchOrderFileTab.ControlPermissions.ApplyPermissionType()

          ' The selected tab is applied a second time, together with its save button. These lines
          ' mirror the selection-gated resets in the first region and use the selection as it
          ' stands after any SelectDefaultTab call above.
          If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .DispatchOrderStockLocation_StockCageTab.Name Then .DispatchOrderStockLocation_StockCageTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .StockLocation_DispatchPalletTab.Name Then .StockLocation_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .DispatchLoadOrderTab.Name Then .DispatchLoadOrderTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .DispatchOrderFileTab.Name Then .DispatchOrderFileTab.ControlPermissions.ApplyPermissionType()
          ' The file tab save button is applied only while the file tab is still selected, which
          ' matches how it was reset and restricted earlier.
          If .Tabs.SelectedTab = .DispatchOrderFileTab.Name Then .DispatchOrderFileSaveButton.ControlPermissions.ApplyPermissionType()

        End With

#End Region

      Catch ex As GALROREN.Common.Structures.ScreenDataException

        ' Screen data exceptions are caught before the general catch so their message, parameter
        ' text and user-facing message are passed on to the abort handler.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As System.Exception

        ' Any other exception is handed over as is, with no extra text. In both cases the screen
        ' is flagged to abort and close rather than the exception being rethrown.
        _cfg.SetAbortAndClose(ex)

      Finally

        ' Runs after success, early exit or either catch. It reports a critical error whenever the
        ' abort flag is set on _cfg, including when it was already set before this refresh
        ' started.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

  End Class

End Namespace
