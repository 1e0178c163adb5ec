' Holds references to the controls of a sales order details screen (tab strip, tabs, buttons,
' filter combo boxes and their labels), together with client IDs and nullable Boolean state flags.
' Every member is an auto-implemented property with no logic of its own, so nothing here creates
' controls or works out flags. Each value stays Nothing until code outside this class assigns it.
' The class is declared as implementing IFields.
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace SalesOrder.Details
Partial Public Class Fields
	Implements RalnoRo.WinForms.Interfaces.IFields

	Public Property HeaderPanelUserInfoLabel As Label
	''' <summary>
	''' Nullable, so Nothing means no screen ID has been assigned, which is distinct from an ID of
	''' 0.
	''' </summary>
	Public Property AppScreenID As Integer?
	''' <summary>
	''' Only the strip itself is stored here; the Tab properties below are separate references, and
	''' nothing in this class checks that they belong to this strip.
	''' </summary>
	Public Property Tabs As TabStrip
	Public Property MainTab As Tab
	Public Property SalesOrderLineTab As Tab
	Public Property SalesOrderTransferLineTab As Tab
	Public Property StockLocation_DeliveryPalletTab As Tab
    Public Property SalesOrderAssetTypeTab As Tab
    Public Property InvoiceSettingsTab As Tab
	Public Property SalesOrderFileTab As Tab
	Public Property AuditTrailTab As Tab

	'Main
	Public Property MainSaveButton As Button
	Public Property MainCancelButton As Button

	''' <summary>
	''' Each tab-specific Save/Cancel pair follows the pattern of MainSaveButton and
	''' MainCancelButton; the delivery pallet and audit trail tabs get action buttons further down
	''' instead of such a pair.
	''' </summary>
	Public Property SalesOrderLineSaveButton As Button
	Public Property SalesOrderLineCancelButton As Button

	Public Property SalesOrderTransferLineSaveButton As Button
	Public Property SalesOrderTransferLineCancelButton As Button

	Public Property SalesOrderAssetTypeSaveButton As Button
	Public Property SalesOrderAssetTypeCancelButton As Button

    Public Property InvoiceSettingsSaveButton As Button
    Public Property InvoiceSettingsCancelButton As Button

	Public Property SalesOrderFileSaveButton As Button
	Public Property SalesOrderFileCancelButton As Button

    ''' <summary>
    ''' These order-level action buttons are plain references; any enabling or hiding based on the
    ''' state flags below is done by whatever code reads this class.
    ''' </summary>
    Public Property SalesOrder_ConfirmButton As Button
    Public Property EditSalesOrder_DeliveryButton As Button
    Public Property CheckInSalesOrderButton As Button
	Public Property CancelSalesOrderButton As Button

	Public Property Main_AddFileRefButton As Button
	Public Property Main_EditAddressButton As Button
	Public Property Main_EditSalesOrderLoadButton As Button

    Public Property SalesOrderLine_ExportSalesOrder_ConfirmationButton As Button
    Public Property SalesOrderLine_ViewSalesOrderLine_OriginalServiceContractButton As Button
    Public Property SalesOrderLine_AddSalesOrderLineButton As Button
    Public Property SalesOrderLine_EditExcelImport_SalesOrderLineButton As Button
    Public Property SalesOrderLine_EditSalesOrderLineImportButton As Button
    Public Property SalesOrderTransferLine_EditSalesOrderLine_ServiceContractTransferButton As Button
    Public Property SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton As Button
    Public Property SalesOrderTransferLine_EditSalesOrderTransferLineImportButton As Button

    Public Property SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton As Button
    Public Property SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton As Button
    Public Property SalesOrderTransferLine_ExportSalesOrderTransferLineButton As Button

    Public Property StockLocation_DeliveryPallet_PrintAllLabelsButton As Button

    Public Property SalesOrderAssetType_SelectAllButton As Button
    Public Property SalesOrderAssetType_DeselectAllButton As Button

	Public Property AuditTrail_UndoDeliveryButton As Button

    Public Property AuditTrail_ExportSalesOrder_RepatriationButton As Button
    Public Property AuditTrail_ExportSalesOrder_TriageOriginatorButton As Button
    Public Property AuditTrail_ExportSalesOrder_TriageConsignmentButton As Button
    Public Property AuditTrail_ExportSalesOrder_DisposalButton As Button

    Public Property AuditTrail_SendDispsoalServiceSummaryButton As Button
    Public Property AuditTrail_SendTriageConsignmentServiceSummaryButton As Button
    Public Property AuditTrail_SendTriageOriginatorServiceSummaryButton As Button
    Public Property AuditTrail_SendRepatriationServiceSummaryButton As Button

    ''' <summary>
    ''' Each filter combo box is followed by a property for its own label, so code that shows, hides
    ''' or moves a filter can reach both controls.
    ''' </summary>
    Public Property SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox As ComboBox
    Public Property SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox_Label As Label
    Public Property SalesOrderLine_AssetStatusIDFilterComboBox As ComboBox
    Public Property SalesOrderLine_AssetStatusIDFilterComboBox_Label As Label
    Public Property SalesOrderLine_OriginalServiceContractIDFilterComboBox As ComboBox
    Public Property SalesOrderLine_OriginalServiceContractIDFilterComboBox_Label As Label

    Public Property SalesOrderTransferLine_AssetTypeIDFilterComboBox As ComboBox
    Public Property SalesOrderTransferLine_AssetTypeIDFilterComboBox_Label As Label

    ''' <summary>
    ''' Both client IDs are nullable and stored independently; this class never compares them, so a
    ''' check such as whether the consignment client is the owner relies on IsConsignmentClientOwner
    ''' being set elsewhere.
    ''' </summary>
    Public Property ClientID As Integer?
	Public Property ConsignmentClientID As Integer?

    ''' <summary>
    ''' Every flag is a nullable Boolean with three states: True, False, or Nothing when it has not
    ''' been set. A reader that tests a flag directly must handle Nothing.
    ''' </summary>
    Public Property HasConsignmentSummaryRecipient As Boolean?
	Public Property HasMissingRepatriationNotification As Boolean?
	Public Property HasNoDisposal As Boolean?
	Public Property HasNoRepatriation As Boolean?
	Public Property HasNoSalesOrderLineImport As Boolean?
	Public Property HasNoSalesOrderTransferLineImport As Boolean?
	Public Property HasNoTriageRefurbishment As Boolean?
	Public Property HasOriginatorSummaryRecipient As Boolean?
	Public Property HasSalesOrderLine As Boolean?
	Public Property HasSalesOrderLineImport As Boolean?
	Public Property HasSalesOrderTransferLine As Boolean?
	Public Property HasSalesOrderTransferLineImport As Boolean?
	''' <summary>
	''' Paired flags such as IsCheckedIn and IsNotCheckedIn, IsConfirmed and IsNotConfirmed, and
	''' IsIncoming and IsNotIncoming are separate properties. Nothing here keeps them opposite, so
	''' code that sets one of a pair must set the other too if readers expect them to disagree.
	''' </summary>
	Public Property IsCheckedIn As Boolean?
	Public Property IsConfirmed As Boolean?
	Public Property IsConsignmentClientOwner As Boolean?
	Public Property IsIncoming As Boolean?
	Public Property IsInvalidServiceContractTransfer As Boolean?
	Public Property IsNotCheckedIn As Boolean?
	Public Property IsNotConfirmed As Boolean?
	Public Property IsNotIncoming As Boolean?
	Public Property IsOpenTransfer As Boolean?
	Public Property IsQuarantineTransferAdd As Boolean?
End Class
End Namespace
