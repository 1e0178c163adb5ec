' Decides, each time it runs, which fields, buttons and tabs on the sales order details screen are
' editable or usable, based on a fresh snapshot of the order's state. RefreshState stores the
' snapshot from GetState in the shared _currentState field. It then resets the permission state of
' the tabs, save buttons and listed controls, and lays ReadOnly or Add values over that baseline
' according to flags on the snapshot. Finally it calls ApplyPermissionType so the controls show
' the result. Failures are recorded on _cfg, and the Finally block raises the critical-error path
' whenever _cfg is marked for abort.
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Utilities
Imports GALROREN.Main.Controls

Namespace SalesOrder.Details

	Partial Public Class BusinessLogic


		''' <summary>
		''' Takes no arguments and returns nothing. All input comes from GetState and _cfg, and all
		''' output is the StatePermissionType and applied state of controls reached through
		''' _cfg.Fields. Tabs.SelectedTab is read many times during the pass. Save buttons are only
		''' reset, assigned and applied for the selected tab, so the result depends on which tab is
		''' showing at the moment of the call. Calling it again after the user changes tab can give
		''' a different outcome for the same order.
		''' </summary>
		Public Sub RefreshState()

			' Neither catch block reacts to the failure itself; each only records it on _cfg, and
			' the Finally block decides what happens next. The early Exit Sub just below also
			' passes through Finally in Visual Basic. So a refresh that is skipped still raises
			' the critical-error path if an abort flag was already set on _cfg before this call.
			Try

				' While a tab filter refresh is in progress, the whole method is skipped and every
				' control keeps the permissions it already had. _currentState is not refreshed
				' either, so other code reading it during that time sees the previous snapshot.
				' Permissions only catch up when RefreshState is called again after the filter
				' refresh has finished.
				If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

				' _cfg.Fields is evaluated once for the With block, so every dotted name below
				' refers to the same field set. The snapshot is taken before any permission is
				' touched, and every condition that follows reads that one snapshot. All controls
				' are therefore judged against the same state, even if the underlying data changes
				' while the pass is running.
				With _cfg.Fields

					'Get Current State
					_currentState = GetState()

					'Reset Permissions
					.MainTab.ControlPermissions.ResetState()
					' Every tab is reset unconditionally in this run of lines. Each save button is
					' reset only in the guarded lines further down, when its own tab is the
					' selected one. A save button on a tab that is not showing is neither reset,
					' assigned nor applied anywhere in this method, so it keeps whatever state it
					' had before the call.
					.SalesOrderLineTab.ControlPermissions.ResetState()
					.SalesOrderTransferLineTab.ControlPermissions.ResetState()
					.StockLocation_DeliveryPalletTab.ControlPermissions.ResetState()
					.SalesOrderAssetTypeTab.ControlPermissions.ResetState()
					.InvoiceSettingsTab.ControlPermissions.ResetState()
					.SalesOrderFileTab.ControlPermissions.ResetState()
					.AuditTrailTab.ControlPermissions.ResetState()
					' Each guard compares SelectedTab with a tab's Name. Provided tab names are
					' distinct, only the pair of lines for the showing tab runs, and that pair
					' resets the tab a second time together with its save button.
					If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ResetState()

					' MainSaveButton is only reset when the main tab is showing. Later in the
					' method, only the OrderComplete status can change it, setting it ReadOnly
					' under the same selected-tab guard.
					If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineTab.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineSaveButton.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineTab.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.ResetState()

					' StockLocation_DeliveryPalletTab and AuditTrailTab have no save button in
					' this method. When either is selected, only the tab itself is reset here and
					' applied at the end.
					If .Tabs.SelectedTab = .StockLocation_DeliveryPalletTab.Name Then .StockLocation_DeliveryPalletTab.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .SalesOrderAssetTypeTab.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .SalesOrderAssetTypeSaveButton.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .InvoiceSettingsTab.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .InvoiceSettingsSaveButton.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .SalesOrderFileTab.Name Then .SalesOrderFileTab.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .SalesOrderFileTab.Name Then .SalesOrderFileSaveButton.ControlPermissions.ResetState()

					If .Tabs.SelectedTab = .AuditTrailTab.Name Then .AuditTrailTab.ControlPermissions.ResetState()

					' These resets cover each field and button that the condition sections may
					' change. The same controls appear, in the same order, in the Apply Security
					' list at the end. A control added to the screen's state handling needs an
					' entry in both lists as well as in the condition sections, otherwise it is
					' never reset or never applied.
					.ExpectedPalletCountTextBox.ControlPermissions.ResetState()
					.IsChargeableCheckBox.ControlPermissions.ResetState()
					.IsNonConformingCheckBox.ControlPermissions.ResetState()
					.NonConformanceNotesTextBox.ControlPermissions.ResetState()
					.OrderNotesTextBox.ControlPermissions.ResetState()
					.SalesOrderLoadIDSelector.ControlPermissions.ResetState()
					.SalesOrderLoadIDSelector_Button.ControlPermissions.ResetState()
					.TransportCostTextBox.ControlPermissions.ResetState()
					.CollectionAddressIDComboBox.ControlPermissions.ResetState()
					.ClientInvoiceGroupTypeIDComboBox.ControlPermissions.ResetState()
					.ClientInvoiceGroupIDComboBox.ControlPermissions.ResetState()
					.SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.ResetState()
					' No condition below assigns this filter combo box, so after every call its
					' applied state is whatever ResetState leaves it with.
					.SalesOrderLine_AssetStatusIDFilterComboBox.ControlPermissions.ResetState()
					.SalesOrderLine_OriginalServiceContractIDFilterComboBox.ControlPermissions.ResetState()
					' From this button down, every control in the list is only ever assigned
					' PermissionType.Add by the Set Control Permissions section. The controls
					' above it are only ever assigned PermissionType.ReadOnly by the Set States
					' section.
					.SalesOrder_ConfirmButton.ControlPermissions.ResetState()
					.EditSalesOrder_DeliveryButton.ControlPermissions.ResetState()
					.CheckInSalesOrderButton.ControlPermissions.ResetState()
					.CancelSalesOrderButton.ControlPermissions.ResetState()
					.Main_AddFileRefButton.ControlPermissions.ResetState()
					.Main_EditAddressButton.ControlPermissions.ResetState()
					.Main_EditSalesOrderLoadButton.ControlPermissions.ResetState()
					.SalesOrderLine_ExportSalesOrder_ConfirmationButton.ControlPermissions.ResetState()
					.SalesOrderLine_ViewSalesOrderLine_OriginalServiceContractButton.ControlPermissions.ResetState()
					.SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.ResetState()
					.SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.ResetState()
					.SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.ResetState()
					.SalesOrderTransferLine_EditSalesOrderLine_ServiceContractTransferButton.ControlPermissions.ResetState()
					.SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton.ControlPermissions.ResetState()
					.SalesOrderTransferLine_EditSalesOrderTransferLineImportButton.ControlPermissions.ResetState()
					.SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton.ControlPermissions.ResetState()
					.SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton.ControlPermissions.ResetState()
					.SalesOrderTransferLine_ExportSalesOrderTransferLineButton.ControlPermissions.ResetState()
					.SalesOrderAssetType_SelectAllButton.ControlPermissions.ResetState()
					.SalesOrderAssetType_DeselectAllButton.ControlPermissions.ResetState()
					.AuditTrail_UndoDeliveryButton.ControlPermissions.ResetState()
					.AuditTrail_ExportSalesOrder_RepatriationButton.ControlPermissions.ResetState()
					.AuditTrail_ExportSalesOrder_TriageOriginatorButton.ControlPermissions.ResetState()
					.AuditTrail_ExportSalesOrder_TriageConsignmentButton.ControlPermissions.ResetState()
					.AuditTrail_ExportSalesOrder_DisposalButton.ControlPermissions.ResetState()
					.AuditTrail_SendDispsoalServiceSummaryButton.ControlPermissions.ResetState()
					.AuditTrail_SendTriageConsignmentServiceSummaryButton.ControlPermissions.ResetState()
					.AuditTrail_SendTriageOriginatorServiceSummaryButton.ControlPermissions.ResetState()
					' This is the last reset. No permission value has been assigned yet at this
					' point, so everything from here on is laid over the freshly reset baseline of
					' this pass.
					.AuditTrail_SendRepatriationServiceSummaryButton.ControlPermissions.ResetState()

					'Set States

					If _currentState.IsTransfer Then .CollectionAddressIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					' Every assignment in the Set States block sets ReadOnly and nothing else, so
					' the order of these lines does not matter. A control ends ReadOnly when at
					' least one of its flags is true, and otherwise keeps its reset value. For
					' example, a non-transfer order whose only true status flag is
					' SalesOrderStatusID_Open leaves CollectionAddressIDComboBox at its reset
					' value, because Open is not among its flags. Its flags are IsTransfer,
					' Cancelled, CheckInCompleteOrTransferred, CheckInPartial, CheckInPending,
					' Confirmed, Delivered, OrderComplete and Processed.
					If _currentState.SalesOrderStatusID_Cancelled Then .CollectionAddressIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .CollectionAddressIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInPartial Then .CollectionAddressIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInPending Then .CollectionAddressIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Confirmed Then .CollectionAddressIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Delivered Then .CollectionAddressIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_OrderComplete Then .CollectionAddressIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Processed Then .CollectionAddressIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					' The expected pallet count uses the collection address status list with
					' Confirmed removed and IsTHN added. Take a Confirmed order that is neither a
					' transfer nor THN: the collection address is locked, but the pallet count
					' stays at its reset value.
					If _currentState.IsTHN Then .ExpectedPalletCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.IsTransfer Then .ExpectedPalletCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Cancelled Then .ExpectedPalletCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .ExpectedPalletCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInPartial Then .ExpectedPalletCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInPending Then .ExpectedPalletCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Delivered Then .ExpectedPalletCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_OrderComplete Then .ExpectedPalletCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Processed Then .ExpectedPalletCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					' Only three flags lock the chargeable checkbox: IsTransfer, Cancelled and
					' OrderComplete. Every other status leaves it at its reset value, including
					' Delivered, Processed and the check-in statuses.
					If _currentState.IsTransfer Then .IsChargeableCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Cancelled Then .IsChargeableCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_OrderComplete Then .IsChargeableCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					' The non-conforming checkbox is locked in the Open and Confirmed statuses as
					' well as Cancelled and OrderComplete, and for transfers. It can therefore
					' only keep its reset value when the order is in some other status, such as
					' Delivered or one of the check-in statuses, and is not a transfer.
					If _currentState.IsTransfer Then .IsNonConformingCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Cancelled Then .IsNonConformingCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Confirmed Then .IsNonConformingCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Open Then .IsNonConformingCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_OrderComplete Then .IsNonConformingCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					' The notes box shares the checkbox's status list but swaps IsTransfer for
					' IsNotNonConforming. For a Delivered order flagged non-conforming, both
					' controls stay at their reset value. If IsNotNonConforming becomes true on
					' the next refresh, the notes lock while the checkbox does not.
					If _currentState.IsNotNonConforming Then .NonConformanceNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Cancelled Then .NonConformanceNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Confirmed Then .NonConformanceNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Open Then .NonConformanceNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_OrderComplete Then .NonConformanceNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					' Order notes are locked only when the order is complete. Every other status,
					' including Cancelled, leaves them at their reset value.
					If _currentState.SalesOrderStatusID_OrderComplete Then .OrderNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					' The load selector and its button are assigned in pairs under identical
					' flags. Both are reset and both are applied, so they always receive the same
					' assignments. The flags are IsNotIncoming, IsTHN, Cancelled,
					' CheckInCompleteOrTransferred, CheckInPartial, CheckInPending, Delivered,
					' OrderComplete and Processed. If one of the pair gains a condition, the other
					' needs it too or the two controls can disagree.
					If _currentState.IsNotIncoming Then .SalesOrderLoadIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.IsNotIncoming Then .SalesOrderLoadIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.IsTHN Then .SalesOrderLoadIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.IsTHN Then .SalesOrderLoadIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Cancelled Then .SalesOrderLoadIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Cancelled Then .SalesOrderLoadIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .SalesOrderLoadIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .SalesOrderLoadIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInPartial Then .SalesOrderLoadIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInPartial Then .SalesOrderLoadIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInPending Then .SalesOrderLoadIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInPending Then .SalesOrderLoadIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Delivered Then .SalesOrderLoadIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Delivered Then .SalesOrderLoadIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_OrderComplete Then .SalesOrderLoadIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_OrderComplete Then .SalesOrderLoadIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Processed Then .SalesOrderLoadIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Processed Then .SalesOrderLoadIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					' Transport cost is locked by IsCheckedIn or IsNotChargeable, as well as by
					' three statuses. For example, a chargeable order that is not checked in and
					' is in status Delivered keeps the transport cost at its reset value, since
					' Delivered is not among these flags.
					If _currentState.IsCheckedIn Then .TransportCostTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.IsNotChargeable Then .TransportCostTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Cancelled Then .TransportCostTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .TransportCostTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_OrderComplete Then .TransportCostTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					' The invoice group combo box is locked by IsNotInvoiceGroup or by Cancelled.
					' The invoice group type combo box is locked only by Cancelled, so a
					' non-cancelled order can have its type selectable while the group itself is
					' read-only.
					If _currentState.IsNotInvoiceGroup Then .ClientInvoiceGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Cancelled Then .ClientInvoiceGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SalesOrderStatusID_Cancelled Then .ClientInvoiceGroupTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					' For transfers, the asset match type filter and the original service contract
					' filter are locked. The asset status filter is not listed here and is left at
					' its reset value.
					If _currentState.IsTransfer Then .SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.IsTransfer Then .SalesOrderLine_OriginalServiceContractIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'Set Tab Permissions

					If _currentState.Add Then
						' Unlike the Set States block, this block assigns both Add and ReadOnly to
						' the same tabs under different flags, so line order matters. The last
						' true condition in source order wins. For example, if both Add and
						' SalesOrderStatusID_Cancelled were true, SalesOrderLineTab would be set
						' to Add here and then to ReadOnly in the Cancelled branch further down,
						' so it would end ReadOnly.
						.SalesOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						' When a tab is given Add while it is the selected tab,
						' SelectDefaultTab(False) is called. The save-button line after it reads
						' SelectedTab again, so the save button is only given Add if the selection
						' is still on this tab once that call returns.
						If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					' The Add flag sets every tab except the main tab to Add, one branch per tab.
					' Each branch repeats the select-default-tab step and the guarded save-button
					' assignment used for the sales order line tab.
					If _currentState.Add Then
						.SalesOrderTransferLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					' The delivery pallet and audit trail branches have no save button, so only
					' the tab is assigned and the default tab is selected if needed.
					If _currentState.Add Then
						.StockLocation_DeliveryPalletTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .StockLocation_DeliveryPalletTab.Name Then .Tabs.SelectDefaultTab(False)
					End If

					If _currentState.Add Then
						.SalesOrderAssetTypeTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .SalesOrderAssetTypeSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					If _currentState.Add Then
						.InvoiceSettingsTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .InvoiceSettingsSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					If _currentState.Add Then
						.SalesOrderFileTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderFileTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderFileTab.Name Then .SalesOrderFileSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					' This is the last tab that the Add flag touches. MainTab gets no state from
					' the Add flag in this method.
					If _currentState.Add Then
						.AuditTrailTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .AuditTrailTab.Name Then .Tabs.SelectDefaultTab(False)
					End If

					' When IsNotConsignmentClientOwner is true, the asset type tab gets Add,
					' unless a later true condition overwrites it. OrderComplete and Processed set
					' this tab to ReadOnly further down, and they do so after this line.
					If _currentState.IsNotConsignmentClientOwner Then
						.SalesOrderAssetTypeTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .SalesOrderAssetTypeSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					' IsNotTransfer is tested separately from IsTransfer below, and each assigns
					' Add to different tabs. IsNotTransfer gives Add to the transfer line tab.
					' IsTransfer gives Add to the delivery pallet and asset type tabs.
					If _currentState.IsNotTransfer Then
						.SalesOrderTransferLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					' IsOpenTransfer gives the sales order line tab Add. Any later true status
					' among Cancelled, CheckInCompleteOrTransferred, CheckInPartial,
					' CheckInPending, Confirmed, OrderComplete or Processed replaces this with
					' ReadOnly, because those branches come after this one.
					If _currentState.IsOpenTransfer Then
						.SalesOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					If _currentState.IsTransfer Then
						.StockLocation_DeliveryPalletTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .StockLocation_DeliveryPalletTab.Name Then .Tabs.SelectDefaultTab(False)
					End If

					If _currentState.IsTransfer Then
						.SalesOrderAssetTypeTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .SalesOrderAssetTypeSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					' In a cancelled order, the transfer line and delivery pallet tabs get Add,
					' and the sales order line tab is made ReadOnly in the next branch.
					If _currentState.SalesOrderStatusID_Cancelled Then
						.SalesOrderTransferLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					If _currentState.SalesOrderStatusID_Cancelled Then
						.StockLocation_DeliveryPalletTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .StockLocation_DeliveryPalletTab.Name Then .Tabs.SelectDefaultTab(False)
					End If

					' ReadOnly branches never call SelectDefaultTab. A user already on the sales
					' order line tab stays there, and if it is showing, its save button is set
					' ReadOnly in place.
					If _currentState.SalesOrderStatusID_Cancelled Then
						.SalesOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' The three check-in statuses all follow the cancelled pattern: Add for the
					' transfer line tab and ReadOnly for the sales order line tab. Unlike
					' Cancelled, they leave the delivery pallet tab unassigned.
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then
						.SalesOrderTransferLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then
						.SalesOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.SalesOrderStatusID_CheckInPartial Then
						.SalesOrderTransferLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					If _currentState.SalesOrderStatusID_CheckInPartial Then
						.SalesOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.SalesOrderStatusID_CheckInPending Then
						.SalesOrderTransferLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					If _currentState.SalesOrderStatusID_CheckInPending Then
						.SalesOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' Confirmed is the only status besides Cancelled and Open that gives Add to
					' the delivery pallet tab. It also gives Add to the transfer line tab and
					' makes the sales order line tab ReadOnly.
					If _currentState.SalesOrderStatusID_Confirmed Then
						.SalesOrderTransferLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					If _currentState.SalesOrderStatusID_Confirmed Then
						.StockLocation_DeliveryPalletTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .StockLocation_DeliveryPalletTab.Name Then .Tabs.SelectDefaultTab(False)
					End If

					If _currentState.SalesOrderStatusID_Confirmed Then
						.SalesOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' Delivered affects only the transfer line tab. The sales order line tab keeps
					' whatever earlier branches assigned, so for a Delivered order that is also
					' IsOpenTransfer, it stays Add.
					If _currentState.SalesOrderStatusID_Delivered Then
						.SalesOrderTransferLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					' Open gives Add to the delivery pallet tab only. No other tab changes here,
					' so an open order's remaining tabs depend on the earlier Add and
					' transfer-related branches.
					If _currentState.SalesOrderStatusID_Open Then
						.StockLocation_DeliveryPalletTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .StockLocation_DeliveryPalletTab.Name Then .Tabs.SelectDefaultTab(False)
					End If

					If _currentState.SalesOrderStatusID_OrderComplete Then
						.SalesOrderTransferLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					' OrderComplete is the only condition in the method that assigns a state to
					' MainTab or MainSaveButton. Both become ReadOnly, and the button only if the
					' main tab is showing.
					If _currentState.SalesOrderStatusID_OrderComplete Then
						.MainTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.SalesOrderStatusID_OrderComplete Then
						.SalesOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' Because this runs after the IsNotConsignmentClientOwner, Add and IsTransfer
					' branches, a completed order's asset type tab ends ReadOnly even if one of
					' those earlier branches had set Add. The Processed branch below behaves the
					' same way.
					If _currentState.SalesOrderStatusID_OrderComplete Then
						.SalesOrderAssetTypeTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .SalesOrderAssetTypeSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.SalesOrderStatusID_Processed Then
						.SalesOrderTransferLineTab.ControlPermissions.StatePermissionType = PermissionType.Add
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .Tabs.SelectDefaultTab(False)
						If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Add
					End If

					If _currentState.SalesOrderStatusID_Processed Then
						.SalesOrderLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' This is the last tab assignment. From here on the tab states are final for
					' this pass, and SelectedTab is no longer changed.
					If _currentState.SalesOrderStatusID_Processed Then
						.SalesOrderAssetTypeTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .SalesOrderAssetTypeSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					'Set Control Permissions

					If _currentState.Add Then .SalesOrder_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' Every assignment in the Set Control Permissions block sets Add only, so line
					' order does not matter: a control ends Add when any one of its flags is true.
					' The confirm button qualifies through Add, three combined flags, or seven
					' statuses. Open, Scheduled and Delivered never qualify it. Confirmed
					' qualifies it only through IsConfirmedAndIsNotByBox.
					If _currentState.IsConfirmedAndIsNotByBox Then .SalesOrder_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsIncomingAndNotIsByBox Then .SalesOrder_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransferAndHasNoSalesOrderTransferLine Then .SalesOrder_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .SalesOrder_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .SalesOrder_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPartial Then .SalesOrder_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPending Then .SalesOrder_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_FullyInvoiced Then .SalesOrder_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .SalesOrder_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Processed Then .SalesOrder_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' The delivery edit button uses SalesOrderStatusID_DeliveredAndIsByBox rather
					' than plain Delivered. A Delivered order that is not by box therefore does
					' not qualify it, unless another listed flag such as IsTHN or IsTransfer is
					' true.
					If _currentState.Add Then .EditSalesOrder_DeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTHN Then .EditSalesOrder_DeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransfer Then .EditSalesOrder_DeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .EditSalesOrder_DeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .EditSalesOrder_DeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_DeliveredAndIsByBox Then .EditSalesOrder_DeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Open Then .EditSalesOrder_DeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .EditSalesOrder_DeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Processed Then .EditSalesOrder_DeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' The check-in button lists Open, Scheduled, Confirmed and Delivered, but none
					' of the check-in statuses. An order in CheckInPartial that is not a transfer
					' and does not have Add set keeps this button at its reset value.
					If _currentState.Add Then .CheckInSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransfer Then .CheckInSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .CheckInSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Confirmed Then .CheckInSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Delivered Then .CheckInSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Open Then .CheckInSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .CheckInSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Processed Then .CheckInSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Scheduled Then .CheckInSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' The cancel button is not given Add for transfers, and Open and Scheduled are
					' not among its statuses. A scheduled, non-transfer order without the Add flag
					' keeps it at its reset value.
					If _currentState.Add Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPartial Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPending Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Confirmed Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Delivered Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Processed Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' Adding a file reference is governed by four flags only: Add, IsTransfer,
					' Open and OrderComplete.
					If _currentState.Add Then .Main_AddFileRefButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransfer Then .Main_AddFileRefButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Open Then .Main_AddFileRefButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .Main_AddFileRefButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' The address edit button has IsTransfer and eight statuses. Open, Scheduled
					' and FullyInvoiced are the statuses that do not qualify it.
					If _currentState.IsTransfer Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPartial Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPending Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Confirmed Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Delivered Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Processed Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' The load edit button and the confirmation export button each depend on a
					' single presence flag, with no status condition at all.
					If _currentState.HasNoSalesOrderLoadID Then .Main_EditSalesOrderLoadButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.HasNoSalesOrderLine Then .SalesOrderLine_ExportSalesOrder_ConfirmationButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' Viewing the original service contract is governed by four statuses:
					' Cancelled, CheckInCompleteOrTransferred, OrderComplete and Processed.
					If _currentState.SalesOrderStatusID_Cancelled Then .SalesOrderLine_ViewSalesOrderLine_OriginalServiceContractButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .SalesOrderLine_ViewSalesOrderLine_OriginalServiceContractButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .SalesOrderLine_ViewSalesOrderLine_OriginalServiceContractButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Processed Then .SalesOrderLine_ViewSalesOrderLine_OriginalServiceContractButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' The add-line and Excel-import buttons share HasSalesOrderLineImport and the
					' same statuses, except that FullyInvoiced is listed only for the add button.
					' The line-import button uses the opposite HasNoSalesOrderLineImport with the
					' Excel-import status list.
					If _currentState.HasSalesOrderLineImport Then .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPartial Then .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPending Then .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Confirmed Then .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_FullyInvoiced Then .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Processed Then .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.HasSalesOrderLineImport Then .SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPartial Then .SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPending Then .SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Confirmed Then .SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Processed Then .SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' With an import present, the add and Excel-import buttons qualify. With none
					' present, this import button qualifies instead. Both groups qualify together
					' whenever one of their shared statuses is true.
					If _currentState.HasNoSalesOrderLineImport Then .SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPartial Then .SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPending Then .SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Confirmed Then .SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Processed Then .SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' The transfer line buttons depend only on transfer line or import presence
					' and on the kind of transfer. No status flag is involved.
					' IsInvalidServiceContractTransfer and IsQuarantineTransferAdd appear for
					' every transfer line button except the export button.
					If _currentState.HasSalesOrderTransferLineImport Then .SalesOrderTransferLine_EditSalesOrderLine_ServiceContractTransferButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsInvalidServiceContractTransfer Then .SalesOrderTransferLine_EditSalesOrderLine_ServiceContractTransferButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsQuarantineTransferAdd Then .SalesOrderTransferLine_EditSalesOrderLine_ServiceContractTransferButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsQuarantineTransferRemove Then .SalesOrderTransferLine_EditSalesOrderLine_ServiceContractTransferButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' The Excel-import transfer button is the only one that qualifies through
					' HasSalesOrderTransferLine. It and the import edit button below are the only
					' ones that also qualify through IsRepatriationTransfer.
					If _currentState.HasSalesOrderTransferLine Then .SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.HasSalesOrderTransferLineImport Then .SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsInvalidServiceContractTransfer Then .SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsQuarantineTransferAdd Then .SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsQuarantineTransferRemove Then .SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsRepatriationTransfer Then .SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.HasNoSalesOrderTransferLineImport Then .SalesOrderTransferLine_EditSalesOrderTransferLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsInvalidServiceContractTransfer Then .SalesOrderTransferLine_EditSalesOrderTransferLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsQuarantineTransferAdd Then .SalesOrderTransferLine_EditSalesOrderTransferLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsQuarantineTransferRemove Then .SalesOrderTransferLine_EditSalesOrderTransferLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsRepatriationTransfer Then .SalesOrderTransferLine_EditSalesOrderTransferLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' The populate and delete buttons share HasNoSalesOrderTransferLine,
					' IsInvalidServiceContractTransfer and IsQuarantineTransferAdd.
					' IsQuarantineTransferRemove qualifies only the delete button.
					If _currentState.HasNoSalesOrderTransferLine Then .SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsInvalidServiceContractTransfer Then .SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsQuarantineTransferAdd Then .SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.HasNoSalesOrderTransferLine Then .SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsInvalidServiceContractTransfer Then .SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsQuarantineTransferAdd Then .SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsQuarantineTransferRemove Then .SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' Export is keyed to HasNoSalesOrderTransferLineGridData rather than to the
					' presence of transfer lines, so it follows what the grid holds.
					If _currentState.HasNoSalesOrderTransferLineGridData Then .SalesOrderTransferLine_ExportSalesOrderTransferLineButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' Select-all and deselect-all qualify on the same two statuses, OrderComplete
					' and Processed, that make SalesOrderAssetTypeTab ReadOnly in the tab block.
					If _currentState.SalesOrderStatusID_OrderComplete Then .SalesOrderAssetType_SelectAllButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Processed Then .SalesOrderAssetType_SelectAllButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .SalesOrderAssetType_DeselectAllButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Processed Then .SalesOrderAssetType_DeselectAllButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' Undo delivery qualifies through IsNotIncoming, IsTHN and seven statuses.
					' CheckInPending, Delivered, Processed and FullyInvoiced are the statuses not
					' listed.
					If _currentState.IsNotIncoming Then .AuditTrail_UndoDeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTHN Then .AuditTrail_UndoDeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .AuditTrail_UndoDeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInCompleteOrTransferred Then .AuditTrail_UndoDeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPartial Then .AuditTrail_UndoDeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Confirmed Then .AuditTrail_UndoDeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Open Then .AuditTrail_UndoDeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_OrderComplete Then .AuditTrail_UndoDeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Scheduled Then .AuditTrail_UndoDeliveryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' The four export buttons each qualify through IsNotCheckedIn or IsTransfer
					' plus a presence flag. Repatriation also has
					' HasMissingRepatriationNotification. The originator and consignment triage
					' exports share HasNoTriageRefurbishment.
					If _currentState.HasMissingRepatriationNotification Then .AuditTrail_ExportSalesOrder_RepatriationButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.HasNoRepatriation Then .AuditTrail_ExportSalesOrder_RepatriationButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsNotCheckedIn Then .AuditTrail_ExportSalesOrder_RepatriationButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransfer Then .AuditTrail_ExportSalesOrder_RepatriationButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.HasNoTriageRefurbishment Then .AuditTrail_ExportSalesOrder_TriageOriginatorButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsNotCheckedIn Then .AuditTrail_ExportSalesOrder_TriageOriginatorButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransfer Then .AuditTrail_ExportSalesOrder_TriageOriginatorButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.HasNoTriageRefurbishment Then .AuditTrail_ExportSalesOrder_TriageConsignmentButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsNotCheckedIn Then .AuditTrail_ExportSalesOrder_TriageConsignmentButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransfer Then .AuditTrail_ExportSalesOrder_TriageConsignmentButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.HasNoDisposal Then .AuditTrail_ExportSalesOrder_DisposalButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsNotCheckedIn Then .AuditTrail_ExportSalesOrder_DisposalButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransfer Then .AuditTrail_ExportSalesOrder_DisposalButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' The four service-summary buttons share IsTransfer and the same five
					' statuses: Cancelled, CheckInPartial, CheckInPending, Delivered and Open.
					' Each adds its own presence flag, and the two triage summaries share
					' HasNoTriageRefurbishment. Unlike the exports, they do not use
					' IsNotCheckedIn.
					If _currentState.HasNoDisposal Then .AuditTrail_SendDispsoalServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransfer Then .AuditTrail_SendDispsoalServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .AuditTrail_SendDispsoalServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPartial Then .AuditTrail_SendDispsoalServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPending Then .AuditTrail_SendDispsoalServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Delivered Then .AuditTrail_SendDispsoalServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Open Then .AuditTrail_SendDispsoalServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.HasNoTriageRefurbishment Then .AuditTrail_SendTriageConsignmentServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransfer Then .AuditTrail_SendTriageConsignmentServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .AuditTrail_SendTriageConsignmentServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPartial Then .AuditTrail_SendTriageConsignmentServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPending Then .AuditTrail_SendTriageConsignmentServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Delivered Then .AuditTrail_SendTriageConsignmentServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Open Then .AuditTrail_SendTriageConsignmentServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.HasNoTriageRefurbishment Then .AuditTrail_SendTriageOriginatorServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransfer Then .AuditTrail_SendTriageOriginatorServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .AuditTrail_SendTriageOriginatorServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPartial Then .AuditTrail_SendTriageOriginatorServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPending Then .AuditTrail_SendTriageOriginatorServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Delivered Then .AuditTrail_SendTriageOriginatorServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Open Then .AuditTrail_SendTriageOriginatorServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					' This is the last assignment. After it, each control's StatePermissionType
					' holds its final value for this pass, and nothing further is applied until
					' the calls below.
					If _currentState.HasNoRepatriation Then .AuditTrail_SendRepatriationServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.IsTransfer Then .AuditTrail_SendRepatriationServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Cancelled Then .AuditTrail_SendRepatriationServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPartial Then .AuditTrail_SendRepatriationServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_CheckInPending Then .AuditTrail_SendRepatriationServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Delivered Then .AuditTrail_SendRepatriationServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add
					If _currentState.SalesOrderStatusID_Open Then .AuditTrail_SendRepatriationServiceSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Add

					'Apply Security
					.ExpectedPalletCountTextBox.ControlPermissions.ApplyPermissionType()
					' ApplyPermissionType runs only after every assignment above, so each control
					' is pushed once with its final value. Calling it earlier in the method would
					' apply a value that later conditions could still change.
					.IsChargeableCheckBox.ControlPermissions.ApplyPermissionType()
					.IsNonConformingCheckBox.ControlPermissions.ApplyPermissionType()
					.NonConformanceNotesTextBox.ControlPermissions.ApplyPermissionType()
					.OrderNotesTextBox.ControlPermissions.ApplyPermissionType()
					.SalesOrderLoadIDSelector.ControlPermissions.ApplyPermissionType()
					.SalesOrderLoadIDSelector_Button.ControlPermissions.ApplyPermissionType()
					.TransportCostTextBox.ControlPermissions.ApplyPermissionType()
					.CollectionAddressIDComboBox.ControlPermissions.ApplyPermissionType()
					.ClientInvoiceGroupTypeIDComboBox.ControlPermissions.ApplyPermissionType()
					.ClientInvoiceGroupIDComboBox.ControlPermissions.ApplyPermissionType()
					.SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
					.SalesOrderLine_AssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
					.SalesOrderLine_OriginalServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
					.SalesOrder_ConfirmButton.ControlPermissions.ApplyPermissionType()
					.EditSalesOrder_DeliveryButton.ControlPermissions.ApplyPermissionType()
					.CheckInSalesOrderButton.ControlPermissions.ApplyPermissionType()
					.CancelSalesOrderButton.ControlPermissions.ApplyPermissionType()
					.Main_AddFileRefButton.ControlPermissions.ApplyPermissionType()
					.Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
					.Main_EditSalesOrderLoadButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderLine_ExportSalesOrder_ConfirmationButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderLine_ViewSalesOrderLine_OriginalServiceContractButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderTransferLine_EditSalesOrderLine_ServiceContractTransferButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderTransferLine_EditSalesOrderTransferLineImportButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderTransferLine_ExportSalesOrderTransferLineButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderAssetType_SelectAllButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderAssetType_DeselectAllButton.ControlPermissions.ApplyPermissionType()
					.AuditTrail_UndoDeliveryButton.ControlPermissions.ApplyPermissionType()
					.AuditTrail_ExportSalesOrder_RepatriationButton.ControlPermissions.ApplyPermissionType()
					.AuditTrail_ExportSalesOrder_TriageOriginatorButton.ControlPermissions.ApplyPermissionType()
					.AuditTrail_ExportSalesOrder_TriageConsignmentButton.ControlPermissions.ApplyPermissionType()
					.AuditTrail_ExportSalesOrder_DisposalButton.ControlPermissions.ApplyPermissionType()
					.AuditTrail_SendDispsoalServiceSummaryButton.ControlPermissions.ApplyPermissionType()
					.AuditTrail_SendTriageConsignmentServiceSummaryButton.ControlPermissions.ApplyPermissionType()
					.AuditTrail_SendTriageOriginatorServiceSummaryButton.ControlPermissions.ApplyPermissionType()
					.AuditTrail_SendRepatriationServiceSummaryButton.ControlPermissions.ApplyPermissionType()
					' Tabs are applied after the individual controls, each tab unconditionally in
					' this run of lines.
					.MainTab.ControlPermissions.ApplyPermissionType()
					.SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
					.SalesOrderTransferLineTab.ControlPermissions.ApplyPermissionType()
					.StockLocation_DeliveryPalletTab.ControlPermissions.ApplyPermissionType()
					.SalesOrderAssetTypeTab.ControlPermissions.ApplyPermissionType()
					.InvoiceSettingsTab.ControlPermissions.ApplyPermissionType()
					.SalesOrderFileTab.ControlPermissions.ApplyPermissionType()
					.AuditTrailTab.ControlPermissions.ApplyPermissionType()
					' SelectedTab is read again here, after any SelectDefaultTab calls in the tab
					' block. The selected tab is applied a second time together with its save
					' button, and save buttons are only applied under this guard, as with their
					' reset and assignment.
					If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineSaveButton.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .SalesOrderTransferLineTab.Name Then .SalesOrderTransferLineSaveButton.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .StockLocation_DeliveryPalletTab.Name Then .StockLocation_DeliveryPalletTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .SalesOrderAssetTypeTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .SalesOrderAssetTypeTab.Name Then .SalesOrderAssetTypeSaveButton.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .InvoiceSettingsTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .InvoiceSettingsSaveButton.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .SalesOrderFileTab.Name Then .SalesOrderFileTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .SalesOrderFileTab.Name Then .SalesOrderFileSaveButton.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .AuditTrailTab.Name Then .AuditTrailTab.ControlPermissions.ApplyPermissionType()

				End With

			Catch ex As ScreenDataException
				' ScreenDataException is caught first because Visual Basic tests catch blocks in
				' order; the general Exception catch below would otherwise take it. Its parameter
				' text and user error message are passed separately from the message.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				' Any other exception is handed over on its own. Either way, _cfg records the
				' abort rather than the exception leaving RefreshState.
				_cfg.SetAbortAndClose(ex)
			Finally
				' This runs after success, after either catch, and after the early Exit Sub. It
				' raises the critical-error screen whenever the abort flag is set, whether this
				' call or earlier code set it.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub


	End Class


End Namespace
