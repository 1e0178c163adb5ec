' Holds the column references for three grids of a sales order's details: transfer lines, delivery
' pallet stock locations and asset types. Each grid gets a structure made only of Shared
' GridColumn properties. The structure therefore serves as a named group, and creating an instance
' of it stores nothing. Each property starts as Nothing until something assigns a column to it.
' Code reads a column through the structure name, so every Fields instance sees the same
' references.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrder.Details
Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Because every property is Shared, two grids built with this column set would share and
    ''' overwrite the same slots. They would not each keep their own columns.
    ''' </summary>
    Friend Structure SalesOrderTransferLineGrid_Columns
        ''' <summary>
        ''' All three structures begin with these same six COLUMN_ entries in the same order.
        ''' Validity, change, deletion and error columns can then be reached by identical names
        ''' whichever grid is in use.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property AssetID As GridColumn
        Public Shared Property AssetModelID As GridColumn
        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property CurrentSalesOrderID As GridColumn
        Public Shared Property CurrentServiceContractID As GridColumn
        Public Shared Property HasTransferToServiceContract As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property SalesOrderTransferLineID As GridColumn
        Public Shared Property TransferFromSalesOrderLineID As GridColumn
        Public Shared Property AssetSerialNo As GridColumn
        Public Shared Property StockLayerStockLocationFullName As GridColumn
        Public Shared Property ServiceContractID As GridColumn
        Public Shared Property TransferToServiceContractName As GridColumn
        Public Shared Property SuggestedOwnerClientID As GridColumn
        Public Shared Property SuggestedOwnerClientName As GridColumn
        Public Shared Property AssetStatusName As GridColumn
        Public Shared Property CurrentServiceContractName As GridColumn
        Public Shared Property SalesOrderNo As GridColumn
        Public Shared Property PostSeparator115753 As GridColumn
        Public Shared Property OwnerClientName As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        Public Shared Property ManufacturerName As GridColumn
        Public Shared Property DeleteButton As GridColumn
        ''' <summary>
        ''' GridDropdownButton closes this set and the stock location set, but the asset type set
        ''' has no such column.
        ''' </summary>
        Public Shared Property GridDropdownButton As GridColumn
    End Structure

    Friend Structure StockLocation_DeliveryPalletGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' IsActive and IsNotActive are declared as two separate columns, and nothing here links
        ''' one to the other.
        ''' </summary>
        Public Shared Property IsActive As GridColumn
        Public Shared Property IsNotActive As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property StockLocationID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property StockLocationName As GridColumn
        Public Shared Property LocationName As GridColumn
        Public Shared Property ParentStockLocationName As GridColumn
        Public Shared Property SalesOrderLineCount As GridColumn
        Public Shared Property StockLocationStatusName As GridColumn
        Public Shared Property GridDropdownButton As GridColumn
    End Structure

    ''' <summary>
    ''' This is the smallest set: the standard six, the key columns, AssetTypeName, IsSelected and
    ''' LastUpdatedText.
    ''' </summary>
    Friend Structure SalesOrderAssetTypeGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property SalesOrderAssetTypeID As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property IsSelected As GridColumn
        Public Shared Property LastUpdatedText As GridColumn
    End Structure

End Class
End Namespace
