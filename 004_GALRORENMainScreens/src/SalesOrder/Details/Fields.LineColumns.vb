' Holds one shared, settable GridColumn reference for each column of the sales order line grid,
' grouped under a structure nested in the Fields partial class. No column is created, configured
' or ordered here: each entry is an auto-implemented Shared property that reads Nothing until some
' code assigns it. Because the values are Shared, one set exists per application domain, so every
' Fields instance sees and overwrites the same references.
Imports RalnoRo.WinForms.Controls.Grids

Namespace SalesOrder.Details

    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' A Structure with only Shared members carries no instance data, so a value of this type
        ''' holds nothing and members are reached through the type name; Friend keeps access inside
        ''' this assembly.
        ''' </summary>
        Friend Structure SalesOrderLineGrid_Columns
            ''' <summary>
            ''' Like every entry below, this starts as Nothing, so calling a member on it before it
            ''' is assigned throws NullReferenceException.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Each property has a public setter, so assigning one replaces the reference for every
            ''' caller at once, with no check for Nothing or duplicates.
            ''' </summary>
            Public Shared Property AssetID As GridColumn
            Public Shared Property AssetStatusID As GridColumn
            Public Shared Property DispatchOrderID As GridColumn
            Public Shared Property FilterAssetMatchTypeID As GridColumn
            Public Shared Property HasAssetID As GridColumn
            Public Shared Property HasDispatchOrderID As GridColumn
            Public Shared Property HasDropdown As GridColumn
            Public Shared Property HasOriginalServiceContractID As GridColumn
            Public Shared Property HasServiceContractID As GridColumn
            Public Shared Property HasTransferFromSalesOrderID As GridColumn
            Public Shared Property HasTransferToSalesOrderID As GridColumn
            Public Shared Property OriginalServiceContractID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property ServiceContractID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property TransferFromSalesOrderID As GridColumn
            Public Shared Property TransferToSalesOrderID As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property StockLayerStockLocationFullName As GridColumn
            ''' <summary>
            ''' Callers name these properties directly, so renaming one, including the numbered
            ''' separator entries, breaks each reference to it at compile time.
            ''' </summary>
            Public Shared Property PostSeparator104090 As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property AssetMatchTypeName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property SalesOrderLineInvoiceStatusName As GridColumn
            Public Shared Property PostSeparator135903 As GridColumn
            Public Shared Property TrackingCode As GridColumn
            Public Shared Property ReturnReasonName As GridColumn
            Public Shared Property PostSeparator134388 As GridColumn
            Public Shared Property SuggestedOwnerClientName As GridColumn
            Public Shared Property OriginalAssetTypeName As GridColumn
            Public Shared Property OriginalAssetModelName As GridColumn
            Public Shared Property OriginalManufacturerName As GridColumn
            Public Shared Property OriginalManufactureYear As GridColumn
            Public Shared Property OriginalServiceContractName As GridColumn
            Public Shared Property ModuleSerialNo As GridColumn
            Public Shared Property BadgeClientName As GridColumn
            Public Shared Property LabelClientName As GridColumn
            Public Shared Property ManufacturerSerialNo As GridColumn
            Public Shared Property PreSeparator103426 As GridColumn
            Public Shared Property ClientPalletRef As GridColumn
            Public Shared Property DispatchOrderNoText As GridColumn
            Public Shared Property TransferToSalesOrderNo As GridColumn
            Public Shared Property TransferFromSalesOrderNo As GridColumn
            Public Shared Property TransferFromOriginatorClientName As GridColumn
            ''' <summary>
            ''' These last entries share the GridColumn type with the data columns, so nothing in
            ''' the declaration sets them apart; any difference comes from how the assigned
            ''' GridColumn is configured.
            ''' </summary>
            Public Shared Property EditSalesOrderLineButton As GridColumn
            Public Shared Property DeleteButton As GridColumn
            Public Shared Property GridDropdownButton As GridColumn

        End Structure

    End Class

End Namespace
