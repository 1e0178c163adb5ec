' Holds the GridColumn handles for three grids: a stock layer grid, an asset grid and a movement
' grid, each grouped in its own nested structure. Every property is Shared, so each value belongs
' to the structure type rather than to an instance, and all code in the application domain reads
' and writes the same handles. No handle is set in these declarations. Each stays Nothing until
' assigned, so reading a column before its assignment yields Nothing.
Imports RalnoRo.WinForms.Controls.Grids

Namespace StockLocation_StockCage.Details

    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Columns of the stock layer grid. All three structures open with the same six COLUMN_
        ''' entries, so each grid carries those columns in addition to its own data columns.
        ''' </summary>
        Friend Structure StockLocation_StockLayerGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' IsNotStockLayerComplete and IsStockLayerComplete are two independent handles, and
            ''' nothing in these declarations keeps their values opposite.
            ''' </summary>
            Public Shared Property IsNotStockLayerComplete As GridColumn

            Public Shared Property IsStockLayerComplete As GridColumn
            Public Shared Property StockCageStockLocationID As GridColumn

            Public Shared Property StockCageStockLocationName As GridColumn


            Public Shared Property StockLayerStockLocationName As GridColumn
            Public Shared Property StockLocationID As GridColumn
            Public Shared Property StockLocationNo As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property StockLocationName As GridColumn
            Public Shared Property AssetCount As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property StockLayerCompletedText As GridColumn
            Public Shared Property StockLocationStatusName As GridColumn
            Public Shared Property GridDropdownButton As GridColumn

        End Structure

        ''' <summary>
        ''' Columns of the asset grid. The PostSeparator entries are ordinary GridColumn handles
        ''' like the others, so they take column slots of their own.
        ''' </summary>
        Friend Structure Asset_StockCageGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property AssetID As GridColumn
            Public Shared Property StockCageStockLocationID As GridColumn
            Public Shared Property StockLayerStockLocationID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property StockLayerStockLocationName As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property AssetMatchTypeName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            ''' <summary>
            ''' Referenced by its exact name, like every handle here, so a rename must follow
            ''' through to each use.
            ''' </summary>
            Public Shared Property PostSeparator112447 As GridColumn
            Public Shared Property CriticalFailureCategoryName As GridColumn
            Public Shared Property CriticalFailServiceItemShortNotes As GridColumn
            Public Shared Property CompositeOwnerClientName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ModelGroupName As GridColumn
            Public Shared Property ManufacturerName As GridColumn
            Public Shared Property PostSeparator112451 As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property DispatchOrderNo As GridColumn
            Public Shared Property EditAssetButton As GridColumn

        End Structure

        Partial Friend Structure Movement_StockCageAssetGrid_Columns

            ''' <summary>
            ''' The movement structure is declared Partial, so its full column set is the union of
            ''' all its partial declarations, and a column name may appear only once across them.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property FilterStockCageStockLocationID As GridColumn
            ''' <summary>
            ''' HasStocktakeID is a handle separate from StocktakeID, and nothing here ties their
            ''' values together.
            ''' </summary>
            Public Shared Property HasStocktakeID As GridColumn

            Public Shared Property MovementID As GridColumn
            Public Shared Property StocktakeID As GridColumn

        End Structure


    End Class

End Namespace
