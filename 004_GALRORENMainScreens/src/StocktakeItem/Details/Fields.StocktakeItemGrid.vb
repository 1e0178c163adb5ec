' Holds the column definitions for the stocktake item grid as shared GridColumn properties, one
' per column. The Fields constructor assigns every property, and the grid is then built from this
' structure's type. Because the properties are shared rather than per instance, every Fields
' object sees the same column objects, and each new Fields replaces them all.
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports GALROREN.Common.Extensions
Namespace StocktakeItem.Details

	Partial Public Class Fields

		Friend Structure StocktakeItemGrid_Columns

			''' <summary>
			''' These six housekeeping columns are named by string literals in the constructor
			''' rather than by silo field constants. Each is a Text column with no caption.
			''' </summary>
			Public Shared Shadows Property COLUMN_ISVALID As GridColumn
			Public Shared Shadows Property COLUMN_HASCHANGED As GridColumn
			Public Shared Shadows Property COLUMN_ISDELETED As GridColumn
			Public Shared Shadows Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Shadows Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Shadows Property COLUMN_ERRORTEXT As GridColumn

			''' <summary>
			''' Columns bound to StocktakeItem_FullList fields. They are either check boxes, hidden
			''' ID columns or view-only captioned text columns, depending on the column type the
			''' constructor passes.
			''' </summary>
			Public Shared Property CanBeDeleted As GridColumn
			Public Shared Property CompositeStocktakeItemID As GridColumn
			Public Shared Property DispatchPalletStockLocationID As GridColumn
			Public Shared Property HandlingUnitStockLocationID As GridColumn
			Public Shared Property IsAllNotPending As GridColumn
			Public Shared Property IsAllPending As GridColumn
			Public Shared Property IsCurrentUser As GridColumn
			Public Shared Property IsDispatchPallet As GridColumn
			Public Shared Property IsHandlingUnit As GridColumn
			Public Shared Property IsNotDeliveryPallet As GridColumn
			Public Shared Property IsRecent As GridColumn
			Public Shared Property IsStockCage As GridColumn
			Public Shared Property StockCageStockLocationID As GridColumn
			Public Shared Property StocktakeID As GridColumn
			Public Shared Property StocktakeItemID As GridColumn
			Public Shared Property StocktakeStockLocationID As GridColumn
			Public Shared Property TrafficLightID As GridColumn
			Public Shared Property ParentHandlingUnitStockLocationName As GridColumn
			Public Shared Property StockLocationName As GridColumn
			Public Shared Property ExpectedStockLocationStockLocationFullName As GridColumn
			Public Shared Property StockLocationTypeName As GridColumn
			Public Shared Property AddedByUserInitials As GridColumn
			Public Shared Property AddedDateTime As GridColumn
			Public Shared Property PreSeparator128121 As GridColumn
			Public Shared Property StocktakeItemStatusName As GridColumn

			''' <summary>
			''' Button columns, created last. Each one is passed an earlier check-box column as its
			''' final argument, so those columns must already be assigned.
			''' </summary>
			Public Shared Property AddStocktakeItemButton As GridColumn
			Public Shared Property EditStockLocation_HandlingUnitButton As GridColumn
			Public Shared Property DeleteButton As GridColumn

		End Structure

	End Class

End Namespace
