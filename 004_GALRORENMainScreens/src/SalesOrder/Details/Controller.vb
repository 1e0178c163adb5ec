' Connects the sales-order details screen's controls to their handlers. The constructor takes one
' Configuration, reads its Fields object for the tab strip, buttons, grids, combo boxes, text
' boxes, check boxes and file list, and subscribes each event to a method on the same
' Configuration's BusinessLogic object. After construction, control runs from a user action on a
' field, through the event, straight into BusinessLogic. The Controller keeps no reference to
' either object and does no further work. Fields and BusinessLogic are the shared state, so both
' must exist before a Controller is created.
Namespace SalesOrder.Details

''' <summary>
''' Holds no fields of its own. Its subscriptions stay in effect after the constructor returns
''' because each delegate is stored in the control's event, not in the Controller.
''' </summary>
Public Class Controller
  ''' <summary>
  ''' Build one Controller per Configuration. Nothing here calls RemoveHandler, so a second
  ''' Controller on the same config would attach every handler again, and each event would then run
  ''' its handler twice. Events raised before this constructor runs never reach BusinessLogic.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)
    ' With evaluates config once, but .Fields is read again on every line, so Fields must not be
    ' Nothing or the first AddHandler throws a NullReferenceException.
    With config
      AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
      ' Each of the six save buttons (main, lines, transfer lines, asset types, invoice settings
      ' and files) gets its own handler, so saving one section does not go through another
      ' section's code.
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.SalesOrderLineSaveButton.Click, AddressOf .BusinessLogic.SalesOrderLineSaveButton_Click
      AddHandler .Fields.SalesOrderTransferLineSaveButton.Click, AddressOf .BusinessLogic.SalesOrderTransferLineSaveButton_Click
      AddHandler .Fields.SalesOrderAssetTypeSaveButton.Click, AddressOf .BusinessLogic.SalesOrderAssetTypeSaveButton_Click
      AddHandler .Fields.InvoiceSettingsSaveButton.Click, AddressOf .BusinessLogic.InvoiceSettingsSaveButton_Click
      AddHandler .Fields.SalesOrderFileSaveButton.Click, AddressOf .BusinessLogic.SalesOrderFileSaveButton_Click

      ' All six cancel buttons share CancelButton_Click, unlike the save buttons above, so
      ' changing that one method alters cancelling in every section at once.
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.SalesOrderLineCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.SalesOrderTransferLineCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.SalesOrderAssetTypeCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.InvoiceSettingsCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.SalesOrderFileCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      ' These are order-level actions: confirm, delivery edit, check-in and cancelling the order.
      ' CancelSalesOrderButton goes to its own handler, not to the shared CancelButton_Click.
      AddHandler .Fields.SalesOrder_ConfirmButton.Click, AddressOf .BusinessLogic.SalesOrder_ConfirmButton_Click
      AddHandler .Fields.EditSalesOrder_DeliveryButton.Click, AddressOf .BusinessLogic.EDITSALESORDER_DELIVERYBUTTON_Click
      AddHandler .Fields.CheckInSalesOrderButton.Click, AddressOf .BusinessLogic.CheckInSalesOrderButton_Click
      AddHandler .Fields.CancelSalesOrderButton.Click, AddressOf .BusinessLogic.CancelSalesOrderButton_Click

      ' VB resolves names case-insensitively, so the upper-case spelling of these handler names
      ' has no effect on which method is bound.
      AddHandler .Fields.Main_AddFileRefButton.Click, AddressOf .BusinessLogic.MAIN_ADDFILEREFBUTTON_Click
      AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
      AddHandler .Fields.Main_EditSalesOrderLoadButton.Click, AddressOf .BusinessLogic.MAIN_EDITSALESORDERLOADBUTTON_Click

      ' Each section button maps to exactly one handler. AddressOf needs a method compatible with
      ' the Click delegate, so renaming a BusinessLogic method or changing its parameters breaks
      ' compilation here.
      AddHandler .Fields.SalesOrderLine_ExportSalesOrder_ConfirmationButton.Click, AddressOf .BusinessLogic.SalesOrderLine_ExportSalesOrder_ConfirmationButton_Click
      AddHandler .Fields.SalesOrderLine_ViewSalesOrderLine_OriginalServiceContractButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_VIEWSALESORDERLINE_ORIGINALSERVICECONTRACTBUTTON_Click
      AddHandler .Fields.SalesOrderLine_AddSalesOrderLineButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_ADDSALESORDERLINEBUTTON_Click
      AddHandler .Fields.SalesOrderLine_EditExcelImport_SalesOrderLineButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_EDITEXCELIMPORT_SALESORDERLINEBUTTON_Click
      AddHandler .Fields.SalesOrderLine_EditSalesOrderLineImportButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_EDITSALESORDERLINEIMPORTBUTTON_Click
      AddHandler .Fields.SalesOrderTransferLine_EditSalesOrderLine_ServiceContractTransferButton.Click, AddressOf .BusinessLogic.SALESORDERTRANSFERLINE_EDITSALESORDERLINE_SERVICECONTRACTTRANSFERBUTTON_Click
      AddHandler .Fields.SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton.Click, AddressOf .BusinessLogic.SALESORDERTRANSFERLINE_EDITEXCELIMPORT_SALESORDERTRANSFERLINEBUTTON_Click
      AddHandler .Fields.SalesOrderTransferLine_EditSalesOrderTransferLineImportButton.Click, AddressOf .BusinessLogic.SALESORDERTRANSFERLINE_EDITSALESORDERTRANSFERLINEIMPORTBUTTON_Click
      AddHandler .Fields.SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton.Click, AddressOf .BusinessLogic.SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton_Click
      AddHandler .Fields.SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton.Click, AddressOf .BusinessLogic.SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton_Click
      AddHandler .Fields.SalesOrderTransferLine_ExportSalesOrderTransferLineButton.Click, AddressOf .BusinessLogic.SalesOrderTransferLine_ExportSalesOrderTransferLineButton_Click
      ' The print-all-labels button and StockLocation_DeliveryPalletGrid below make up the stock
      ' location wiring.
      AddHandler .Fields.StockLocation_DeliveryPallet_PrintAllLabelsButton.Click, AddressOf .BusinessLogic.StockLocation_DeliveryPallet_PrintAllLabelsButton_Click
      AddHandler .Fields.SalesOrderAssetType_SelectAllButton.Click, AddressOf .BusinessLogic.SalesOrderAssetType_SelectAllButton_Click
      AddHandler .Fields.SalesOrderAssetType_DeselectAllButton.Click, AddressOf .BusinessLogic.SalesOrderAssetType_DeselectAllButton_Click
      ' The audit trail section has one undo action, four export buttons and four send-summary
      ' buttons. The export set and the send set cover the same four kinds: repatriation, triage
      ' originator, triage consignment and disposal.
      AddHandler .Fields.AuditTrail_UndoDeliveryButton.Click, AddressOf .BusinessLogic.AuditTrail_UndoDeliveryButton_Click
      AddHandler .Fields.AuditTrail_ExportSalesOrder_RepatriationButton.Click, AddressOf .BusinessLogic.AuditTrail_ExportSalesOrder_RepatriationButton_Click
      AddHandler .Fields.AuditTrail_ExportSalesOrder_TriageOriginatorButton.Click, AddressOf .BusinessLogic.AuditTrail_ExportSalesOrder_TriageOriginatorButton_Click
      AddHandler .Fields.AuditTrail_ExportSalesOrder_TriageConsignmentButton.Click, AddressOf .BusinessLogic.AuditTrail_ExportSalesOrder_TriageConsignmentButton_Click
      AddHandler .Fields.AuditTrail_ExportSalesOrder_DisposalButton.Click, AddressOf .BusinessLogic.AuditTrail_ExportSalesOrder_DisposalButton_Click
      AddHandler .Fields.AuditTrail_SendDispsoalServiceSummaryButton.Click, AddressOf .BusinessLogic.AuditTrail_SendDispsoalServiceSummaryButton_Click
      AddHandler .Fields.AuditTrail_SendTriageConsignmentServiceSummaryButton.Click, AddressOf .BusinessLogic.AuditTrail_SendTriageConsignmentServiceSummaryButton_Click
      AddHandler .Fields.AuditTrail_SendTriageOriginatorServiceSummaryButton.Click, AddressOf .BusinessLogic.AuditTrail_SendTriageOriginatorServiceSummaryButton_Click
      AddHandler .Fields.AuditTrail_SendRepatriationServiceSummaryButton.Click, AddressOf .BusinessLogic.AuditTrail_SendRepatriationServiceSummaryButton_Click

      ' SalesOrderLineGrid subscribes five events. The other grids take different subsets, so an
      ' event that is not listed for a grid never reaches BusinessLogic.
      AddHandler .Fields.SalesOrderLineGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderLineGrid_ButtonClick
      AddHandler .Fields.SalesOrderLineGrid.GridChanged, AddressOf .BusinessLogic.SalesOrderLineGrid_GridChanged
      AddHandler .Fields.SalesOrderLineGrid.Leave, AddressOf .BusinessLogic.SalesOrderLineGrid_Leave
      AddHandler .Fields.SalesOrderLineGrid.RowClick, AddressOf .BusinessLogic.SalesOrderLineGrid_RowClick
      AddHandler .Fields.SalesOrderLineGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderLineGrid_RowDoubleClick

      AddHandler .Fields.SalesOrderTransferLineGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderTransferLineGrid_ButtonClick
      AddHandler .Fields.SalesOrderTransferLineGrid.GridChanged, AddressOf .BusinessLogic.SalesOrderTransferLineGrid_GridChanged
      AddHandler .Fields.SalesOrderTransferLineGrid.Leave, AddressOf .BusinessLogic.SalesOrderTransferLineGrid_Leave
      ' Only SalesOrderTransferLineGrid subscribes CellEditorInitialised, so per-cell editor setup
      ' runs for transfer lines alone.
      AddHandler .Fields.SalesOrderTransferLineGrid.CellEditorInitialised, AddressOf .BusinessLogic.SalesOrderTransferLineGrid_CellEditorInitialised
      AddHandler .Fields.SalesOrderTransferLineGrid.RowClick, AddressOf .BusinessLogic.SalesOrderTransferLineGrid_RowClick
      AddHandler .Fields.SalesOrderTransferLineGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderTransferLineGrid_RowDoubleClick

      ' The pallet grid routes only button clicks and row double-clicks. Changes, single clicks
      ' and leaving this grid are not passed on.
      AddHandler .Fields.StockLocation_DeliveryPalletGrid.ButtonClick, AddressOf .BusinessLogic.StockLocation_DeliveryPalletGrid_ButtonClick
      AddHandler .Fields.StockLocation_DeliveryPalletGrid.RowDoubleClick, AddressOf .BusinessLogic.StockLocation_DeliveryPalletGrid_RowDoubleClick

      ' The asset type grid has no ButtonClick or RowDoubleClick subscription, only change, leave
      ' and single-click.
      AddHandler .Fields.SalesOrderAssetTypeGrid.GridChanged, AddressOf .BusinessLogic.SalesOrderAssetTypeGrid_GridChanged
      AddHandler .Fields.SalesOrderAssetTypeGrid.Leave, AddressOf .BusinessLogic.SalesOrderAssetTypeGrid_Leave
      AddHandler .Fields.SalesOrderAssetTypeGrid.RowClick, AddressOf .BusinessLogic.SalesOrderAssetTypeGrid_RowClick

      ' The file grid takes the same five events as SalesOrderLineGrid.
      AddHandler .Fields.SalesOrderFileGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderFileGrid_ButtonClick
      AddHandler .Fields.SalesOrderFileGrid.GridChanged, AddressOf .BusinessLogic.SalesOrderFileGrid_GridChanged
      AddHandler .Fields.SalesOrderFileGrid.Leave, AddressOf .BusinessLogic.SalesOrderFileGrid_Leave
      AddHandler .Fields.SalesOrderFileGrid.RowClick, AddressOf .BusinessLogic.SalesOrderFileGrid_RowClick
      AddHandler .Fields.SalesOrderFileGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderFileGrid_RowDoubleClick

      ' Each of the three line filters has its own handler, which runs whenever that combo box's
      ' selected value changes.
      AddHandler .Fields.SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.SalesOrderLine_AssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderLine_AssetStatusIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.SalesOrderLine_OriginalServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderLine_OriginalServiceContractIDFilterComboBox_SelectedValueChanged

      AddHandler .Fields.SalesOrderTransferLine_AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderTransferLine_AssetTypeIDFilterComboBox_SelectedValueChanged

      ' Each header field reports its changes to a handler named after it: text boxes through
      ' TextChanged and check boxes through ToggleStateChanged.
      AddHandler .Fields.ExpectedPalletCountTextBox.TextChanged, AddressOf .BusinessLogic.ExpectedPalletCountTextBox_TextChanged
      AddHandler .Fields.IsChargeableCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsChargeableCheckBox_ToggleStateChanged
      AddHandler .Fields.IsNonConformingCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNonConformingCheckBox_ToggleStateChanged
      AddHandler .Fields.NonConformanceNotesTextBox.TextChanged, AddressOf .BusinessLogic.NonConformanceNotesTextBox_TextChanged
      AddHandler .Fields.OrderNotesTextBox.TextChanged, AddressOf .BusinessLogic.OrderNotesTextBox_TextChanged
      ' SalesOrderLoadIDSelector has two entry points, typed text and its companion button, and
      ' each goes to a different handler.
      AddHandler .Fields.SalesOrderLoadIDSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderLoadIDSelector_TextChanged
      AddHandler .Fields.SalesOrderLoadIDSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderLoadIDSelectorButton_Click
      AddHandler .Fields.TransportCostTextBox.TextChanged, AddressOf .BusinessLogic.TransportCostTextBox_TextChanged

      ' The collection address box and both client invoice group boxes notify on selected-value
      ' change. The group type box and the group box use separate handlers.
      AddHandler .Fields.CollectionAddressIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CollectionAddressIDComboBox_SelectedValueChanged
      AddHandler .Fields.ClientInvoiceGroupTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged
      AddHandler .Fields.ClientInvoiceGroupIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupIDComboBox_SelectedValueChanged

      ' Files dropped onto FileListBox reach BusinessLogic through DragDrop, which is the last
      ' subscription made.
      AddHandler .Fields.FileListBox.DragDrop, AddressOf .BusinessLogic.FileListBox_DragDrop
    End With
  End Sub
End Class

End Namespace
