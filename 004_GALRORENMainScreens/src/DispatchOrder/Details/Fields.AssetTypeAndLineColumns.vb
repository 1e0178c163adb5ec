' Gathers the column handles of two grids into Friend structures nested in the partial Fields
' class. Every member is a Shared property of type GridColumn, so the handles belong to the
' structure type rather than to any instance. All code in the assembly therefore reads and writes
' the same references. No initializers appear, so each property is Nothing until some code assigns
' it, and reading a column before then yields Nothing.
Imports RalnoRo.Enums
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Namespace DispatchOrder.Details
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Holds one GridColumn per column of the asset type grid; because every member is Shared,
        ''' the structure is never needed as a value.
        ''' </summary>
        Friend Structure DispatchOrderAssetTypeGrid_Columns
            ''' <summary>
            ''' The six COLUMN_ entries are row state and error columns, and they appear under the
            ''' same names at the top of the sales order line structure too.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' Identifier columns are listed first, then name and count columns, then button
            ''' columns.
            ''' </summary>
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property DispatchOrderAssetTypeID As GridColumn
            Public Shared Property DispatchOrderID As GridColumn
            Public Shared Property HasRemainingAsset As GridColumn
            Public Shared Property HasSalesOrderLine As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property MaxAssetCount As GridColumn
            ''' <summary>
            ''' Separator entries are declared as GridColumn like the data columns, so they are
            ''' stored and reached in the same way.
            ''' </summary>
            Public Shared Property PostSeparator103860 As GridColumn
            Public Shared Property DispatchApprovedAssetCount As GridColumn
            Public Shared Property OnPalletAssetCount As GridColumn
            Public Shared Property OnLoadAssetCount As GridColumn
            Public Shared Property DispatchedAssetCount As GridColumn
            Public Shared Property TotalAssetCount As GridColumn
            Public Shared Property RemainingAssetCount As GridColumn
            Public Shared Property PreSeparator103864 As GridColumn
            Public Shared Property LastUpdatedText As GridColumn
            ''' <summary>
            ''' Three button columns close this structure.
            ''' </summary>
            Public Shared Property EditSalesOrderLine_DispatchApprovalButton As GridColumn
            Public Shared Property ViewAssetsButton As GridColumn
            Public Shared Property EditDispatchOrderAssetTypeButton As GridColumn
        End Structure

        ''' <summary>
        ''' Holds the sales order line grid's columns as its own Shared members, so assigning a
        ''' column here leaves any same-named member of the asset type structure untouched.
        ''' </summary>
        Friend Structure SalesOrderLineGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' AssetModelID, AssetTypeID, DispatchOrderID and TrafficLightID also exist in the
            ''' asset type structure, yet each pair is two separate Shared properties.
            ''' </summary>
            Public Shared Property AssetID As GridColumn
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property DispatchApprovedStatusID As GridColumn
            Public Shared Property DispatchOrderID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property LocationName As GridColumn
            Public Shared Property StockLocationStockLocationName As GridColumn
            Public Shared Property HandlingUnitStockLocationName As GridColumn
            Public Shared Property StockLayerStockLocationFullName As GridColumn
            Public Shared Property DispatchLayerStockLocationFullName As GridColumn
            Public Shared Property DispatchApprovedDate As GridColumn
            Public Shared Property DispatchApprovedUserInitials As GridColumn
            Public Shared Property DispatchedText As GridColumn
            Public Shared Property DispatchApprovedStatusName As GridColumn
            ''' <summary>
            ''' This separator is the only one in this structure.
            ''' </summary>
            Public Shared Property PostSeparator127197 As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property OwnerClientName As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ModelGroupName As GridColumn
            Public Shared Property ReturnReasonName As GridColumn
            Public Shared Property CriticalFailureCategoryName As GridColumn
            ''' <summary>
            ''' Unlike the asset type structure, this one ends with a single dropdown button column.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure

    End Class
End Namespace
