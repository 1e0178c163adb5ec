' Holds one grid column object for each column of two grids, one for stocktake items and one for
' stocktake assets, as shared properties on two structures. Neither structure has instance fields,
' so code reaches each column through the structure name and never needs a structure value. Each
' property stays Nothing until something assigns it, so reading a column before then yields
' Nothing. Because the properties are shared, every screen in the process that uses this class
' sees the same column objects.
Namespace Stocktake.Details
Partial Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields

  ' Defines all columns in the "StocktakeItem" grid.
  Friend Structure StocktakeItemGrid_Columns
    ''' <summary>
    ''' The six COLUMN_ properties open this list and repeat with identical names at the top of the
    ''' asset grid's structure; keeping both lists in step lets the same names serve either grid.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' From here on each column of the item grid has its own shared property. Removing one here
    ''' makes every reference to it fail to compile rather than fail at run time.
    ''' </summary>
    Public Shared Property CompositeStocktakeItemID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property DispatchPalletStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property HandlingUnitStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsDispatchPallet As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsHandlingUnit As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsNotDeliveryPallet As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsStockCage As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StockCageStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StocktakeID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StocktakeItemStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StocktakeStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StockLocationStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ParentHandlingUnitStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ExpectedStockLocationStockLocationFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StockLocationTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AddedByUserInitials As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AddedDateTime As RalnoRo.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' PreSeparator128097 is declared between the user and time columns and the status columns. The
    ''' number is part of the identifier, so any reference must use the name exactly as it stands.
    ''' </summary>
    Public Shared Property PreSeparator128097 As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StocktakeItemStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property EditStockLocation_HandlingUnitButton As RalnoRo.WinForms.Controls.Grids.GridColumn
  End Structure

  ' Defines all columns in the "StocktakeAsset" grid.
  Partial Friend Structure StocktakeAssetGrid_Columns
    ''' <summary>
    ''' These six properties have the same names as the item grid's but are separate shared storage,
    ''' so a column assigned under one structure is not visible through the other.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Several columns come in paired names, such as IsDispatchPallet and IsNotDispatchPallet or
    ''' HasReSort and HasNoReSort. Each member of a pair is a distinct property with its own
    ''' storage, so assigning one leaves the other unchanged.
    ''' </summary>
    Public Shared Property AssetID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property CompositeStocktakeAssetID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ExpectedStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property FileRefID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property HasFileRefID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property HasNoReSort As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property HasReSort As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsDispatchPallet As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsExpectedInDispatchPallet As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsNotDispatchPallet As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsNotExpectedInDispatchPallet As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsNotReSortedToDispatchPallet As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsReSortedToDispatchPallet As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ReSortStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StocktakeID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StocktakeItemStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StocktakeStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TempStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property StocktakeStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' PostSeparator128186 is the last property declared for the asset grid. Like every other
    ''' member here, it only holds a column and has no behaviour of its own.
    ''' </summary>
    Public Shared Property PostSeparator128186 As RalnoRo.WinForms.Controls.Grids.GridColumn
  End Structure
End Class
End Namespace
