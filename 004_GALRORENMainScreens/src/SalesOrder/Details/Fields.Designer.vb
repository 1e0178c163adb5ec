Imports GALROREN.Main.Screens.SalesOrder.SalesOrderLine
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrder.Details

Partial Public Class Fields : Implements IFields

#Region "Configuration"

#Region "Fields"

    Private ReadOnly _cfg As Configuration

#End Region

#End Region

#Region "Screen Elements"

#Region "Fields"

    ' DragDropHelper
    '
    Friend Property DragDropHelper As RalnoRo.WinForms.Controls.ListBoxes.ListBoxDragDropHelper

    ' Update Error List
    Friend Property UpdateErrorList As List(Of String)

    ' Header Panel Title Label
    '
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

    ' Header Panel SubTitle Label
    '
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

    ' Header Panel User Info Label
    '

    ' App Screen ID
    '

    ' Tabs
    '

    ' Main Tab fields
    '

    ' SalesOrderLine Tab fields
    '

    ' SalesOrderTransferLine Tab fields
    '

    ' StockLocation_DeliveryPallet Tab fields
    '

    ' SalesOrder_AssetType Tab fields
    '

    ' InvoiceSettings Tab fields
    '

    ' SalesOrderFile Tab fields
    '

    ' AuditTrail Tab fields
    '

    ' Button Toolbar with extra buttons
    '

    ' Grid Toolbars with extra buttons
    '

    ' Audit Trail tab fields

    ' Header Panel ComboBox Filters
    '

#End Region

#End Region

#Region "Data Sources"

#Region "Fields"

    ' Primary Data Source Criteria
    '

    ' Primary Data Source Fields
    '

#End Region

#End Region

#Region "Database Controls"

#Region "Main Tab"

#Region "Fields"

    ' ------------------
    ' Detail fields
    ' ------------------

    ' Actual Delivery Date Time (ActualDeliveryDateTime - System.DateTime)
    '

    ' Consignment Client Name (ConsignmentClientName - System.String)
    '

    ' Delivery Pallet Count (DeliveryPalletCount - System.Int32)
    '

    ' Expected Pallet Count (ExpectedPalletCount - System.Int32)
    '

    ' Is Chargeable (IsChargeable - System.Boolean)
    '

    ' Is NonConforming (IsNonConforming - System.Boolean)
    '

    ' Location Name (LocationName - System.String)
    '

    ' Non Conformance Notes (NonConformanceNotes - System.String)
    '

    ' Order Date Time (OrderDateTime - System.DateTime)
    '

    ' Order Notes (OrderNotes - System.String)
    '

    ' Originator Client Name (OriginatorClientName - System.String)
    '

    ' Repatriated From Client Name (RepatriatedFromClientName - System.String)
    '

    ' SalesOrderLoad ID Selector (SalesOrderLoadID - Integer?)
    '

    ' SalesOrderNo (SalesOrderNo - System.Int32)
    '

    ' SalesOrderStatusName (SalesOrderStatusName - System.String)
    '

    ' SalesOrderTypeName (SalesOrderTypeName - System.String)
    '

    ' Scheduled Collection Date (ScheduledCollectionDate - System.DateTime)
    '

    ' Scheduled Delivery Date (ScheduledDeliveryDate - System.DateTime)
    '

    ' Transport Cost (TransportCost - System.Double)
    '

    ' Unloaded Weight (UnloadedWeight - System.Double)
    '

    ' Weighbridge TicketName (WeighbridgeTicketName - System.String)
    '

    ' CollectionAddressID ComboBox (AddressID - System.Int32)
    '

    ' ClientInvoiceGroupType ComboBox (ClientInvoiceGroupTypeID - System.Int32)
    '

    ' ClientInvoiceGroup ComboBox (ClientInvoiceGroupID - System.Int32)
    '

    ' Files List Box 
    '

    ' ------------------
    ' Status fields
    ' ------------------

    ' Actual Delivery Text (ActualDeliveryText - System.String)
    '

    ' Added Text (AddedText - System.String)
    '

    ' Cancelled Text (CancelledText - System.String)
    '

    ' Checked In Text (CheckedInText - System.String)
    '

    ' Confirmed Text (ConfirmedText - System.String)
    '

    ' Disposal Report Sent Text (DisposalReportSentText - System.String)
    '

    ' Last Updated Text (LastUpdatedText - System.String)
    '

    ' Repatriation Report Sent Text (RepatriationReportSentText - System.String)
    '

    ' Triage Consignment Report Sent Text (TriageConsignmentReportSentText - System.String)
    '

    ' Triage Originator Report Sent Text (TriageOriginatorReportSentText - System.String)
    '

#End Region

#End Region

#Region "SalesOrderLine Tab"

#Region "Fields"

    ' ------------------
    ' Detail Grid
    ' ------------------

    ' SalesOrderLine Grid
    '

#End Region

#End Region

#Region "SalesOrderTransferLine Tab"

#Region "Fields"

    ' ------------------
    ' Detail Grid
    ' ------------------

    ' SalesOrderTransferLine Grid
    '

#End Region

#End Region

#Region "StockLocation_DeliveryPallet Tab"

#Region "Fields"

    ' ------------------
    ' Detail Grid
    ' ------------------

    ' StockLocation_DeliveryPallet Grid
    '

#End Region

#End Region

#Region "SalesOrderAssetType Tab"

#Region "Fields"

    ' ------------------
    ' Detail Grid
    ' ------------------

    ' SalesOrderAssetType Grid
    '

#End Region

#End Region

#Region "SalesOrder_File Tab"

#Region "Fields"

    ' ------------------
    ' Detail Grid
    ' ------------------

    ' SalesOrderFile Grid
    '

#End Region

#End Region

#End Region

End Class

End Namespace
