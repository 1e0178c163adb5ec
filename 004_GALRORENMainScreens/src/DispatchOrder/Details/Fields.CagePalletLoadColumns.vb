' Declares, for three grids of the dispatch order details fields, one set of GridColumn handles
' per grid, so other code can refer to each column through a typed property. Each nested structure
' groups the columns of one grid. The structures carry no instance data, because every member is
' Shared. Each property holds its type's default value until some code assigns it, so any code
' that reads a column must run after that assignment.
Option Explicit On
Option Strict On
Option Infer Off

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids

Namespace DispatchOrder.Details

	Partial Public Class Fields
		Implements IFields


    ''' <summary>
    ''' Column handles for the stock cage grid. Because the properties are Shared, every Fields
    ''' instance sees the same GridColumn objects, and assigning one changes it for every reader.
    ''' </summary>
    Friend Structure DispatchOrderStockLocation_StockCageGrid_Columns
        ''' <summary>
        ''' The six COLUMN_ entries, from here through COLUMN_ERRORTEXT, recur with identical names
        ''' and order at the head of all three structures.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property DispatchOrderID As GridColumn
        Public Shared Property HasCurrentDispatchOrderAsset As GridColumn
        Public Shared Property IsAvailableToProcess As GridColumn
        Public Shared Property LocationID As GridColumn
        Public Shared Property StockCageStockLocationID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property StockCageStockLocationName As GridColumn
        Public Shared Property LocationName As GridColumn
        Public Shared Property StockLocationStockLocationName As GridColumn
        Public Shared Property HandlingUnitStockLocationName As GridColumn
        Public Shared Property StockCageLayerCount As GridColumn
        Public Shared Property IsWholeStockCage As GridColumn
        ''' <summary>
        ''' These four count columns are independent properties, and nothing in this structure ties
        ''' TotalAssetCount to the other three counts.
        ''' </summary>
        Public Shared Property CurrentDispatchOrderAssetCount As GridColumn
        Public Shared Property AnotherDispatchOrderAssetCount As GridColumn
        Public Shared Property NoDispatchOrderAssetCount As GridColumn
        Public Shared Property TotalAssetCount As GridColumn
        Public Shared Property PreSeparator127230 As GridColumn
        Public Shared Property PickedMovementCount As GridColumn
        ''' <summary>
        ''' The two button columns close this grid's list, after the count and movement columns.
        ''' </summary>
        Public Shared Property EditDispatchOrder_ProcessingButton As GridColumn
        Public Shared Property EditStockLocation_StockCageButton As GridColumn
    End Structure
    ''' <summary>
    ''' Column handles for the dispatch pallet grid. It has the same six leading COLUMN_ entries and
    ''' the same Shared lifetime as the stock cage grid.
    ''' </summary>
    Friend Structure StockLocation_DispatchPalletGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' DispatchLoadID and DispatchLoadNoText also appear in the dispatch load order grid below.
        ''' They are separate properties there, so assigning one structure's column leaves the
        ''' other's unchanged.
        ''' </summary>
        Public Shared Property DispatchLoadID As GridColumn
        Public Shared Property DispatchOrderID As GridColumn
        Public Shared Property DispatchPalletStockLocationID As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property LocationID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property DispatchPalletStockLocationName As GridColumn
        Public Shared Property LocationName As GridColumn
        Public Shared Property StockLocationStockLocationName As GridColumn
        Public Shared Property DispatchLoadNoText As GridColumn
        Public Shared Property LayerCount As GridColumn
        Public Shared Property SalesOrderLine_IsInStockCount As GridColumn
        Public Shared Property StockLocationStatusName As GridColumn
        Public Shared Property AddedText As GridColumn
        Public Shared Property PrintLabelButton As GridColumn
        Public Shared Property EditStockLocation_DispatchPalletButton As GridColumn
    End Structure
    ''' <summary>
    ''' Column handles for the dispatch load order grid, the shortest of the three. After the six
    ''' leading COLUMN_ entries it adds IDs, load number text, transport cost, last-updated text and
    ''' an edit button.
    ''' </summary>
    Friend Structure DispatchLoadOrderGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property DispatchLoadID As GridColumn
        Public Shared Property DispatchLoadOrderID As GridColumn
        Public Shared Property DispatchOrderID As GridColumn
        Public Shared Property DispatchLoadNoText As GridColumn
        Public Shared Property TransportCost As GridColumn
        Public Shared Property LastUpdatedText As GridColumn
        Public Shared Property EditDispatchLoadButton As GridColumn
    End Structure
End Class
End Namespace
