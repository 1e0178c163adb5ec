' Holds one shared GridColumn handle for each column of three grids: a stocktake asset grid, a
' movement grid and a stock-location movement grid. The structures hold only Public Shared
' properties, so each value belongs to the type and not to a structure instance, and every caller
' reads the same handle through the type name. The properties start as Nothing, and no code here
' assigns them, so a column must be set before it is read. The asset grid structure is Partial, so
' other declarations of that same structure can add members to it.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces

Namespace Stocktake.Details
Partial Public Class Fields
Implements IFields

#Region "Fields"

    Partial Friend Structure StocktakeAssetGrid_Columns
        ''' <summary>
        ''' Friend on the enclosing structure limits these Public properties, so they can be reached
        ''' only from inside this assembly.
        ''' </summary>
        Public Shared Property PreSeparator128224 As GridColumn

        Public Shared Property PostSeparator128230 As GridColumn

        Public Shared Property PreSeparator128181 As GridColumn

        Public Shared Property GridDropdownButton As GridColumn

        Public Shared Property AssetSerialNo As GridColumn

        Public Shared Property PreSeparator134723 As GridColumn

        Public Shared Property ExpectedStockLayerStockLocationFullName As GridColumn

        Public Shared Property ReSortStockLayerStockLocationFullName As GridColumn

        Public Shared Property TempStockLocationFullName As GridColumn

        Public Shared Property DispatchOrderNo As GridColumn

        Public Shared Property AssetTypeName As GridColumn

        Public Shared Property AssetModelName As GridColumn

        Public Shared Property ConsignmentClientName As GridColumn

        Public Shared Property CompositeOwnerClientName As GridColumn

        Public Shared Property ServiceContractName As GridColumn

        Public Shared Property AddedByUserInitials As GridColumn

        Public Shared Property AddedDateTime As GridColumn

        Public Shared Property StocktakeItemStatusName As GridColumn

    End Structure

    ''' <summary>
    ''' This structure is not Partial, so all of its members are the ones listed here. Names it
    ''' shares with the asset grid structure, such as AssetSerialNo, are separate Shared values
    ''' because each one belongs to its own type.
    ''' </summary>
    Friend Structure MovementGrid_Columns
        ''' <summary>
        ''' The six COLUMN_ properties are also declared in StockLocationMovementGrid_Columns, but
        ''' each structure keeps its own value, so setting one never sets the other.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' Each ID is only a GridColumn reference, so nothing here links it to a data type or
        ''' checks that it has been assigned.
        ''' </summary>
        Public Shared Property MovementID As GridColumn
        Public Shared Property StocktakeID As GridColumn
        Public Shared Property StocktakeStockLocationID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property MovementTypeName As GridColumn
        Public Shared Property FromStockLocationFullName As GridColumn
        Public Shared Property ToStockLocationFullName As GridColumn
        Public Shared Property AssetSerialNo As GridColumn
        Public Shared Property PostSeparator128365 As GridColumn
        Public Shared Property DispatchOrderNo As GridColumn
        Public Shared Property ConsignmentClientName As GridColumn
        Public Shared Property CompositeOwnerClientName As GridColumn
        Public Shared Property ServiceContractName As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        Public Shared Property ModelGroupName As GridColumn
        Public Shared Property StocktakeItemStatusName As GridColumn
        Public Shared Property PostSeparator130918 As GridColumn
        Public Shared Property AddedDateTime As GridColumn
        Public Shared Property AddedByUserInitals As GridColumn

    End Structure

    ''' <summary>
    ''' The first eleven property names match MovementGrid_Columns. Each end of a movement, however,
    ''' has a location name plus separate stock-location and handling-unit names instead of one
    ''' full-name column.
    ''' </summary>
    Friend Structure StockLocationMovementGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property MovementID As GridColumn
        Public Shared Property StocktakeID As GridColumn
        Public Shared Property StocktakeStockLocationID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property MovementTypeName As GridColumn
        Public Shared Property ItemStockLocationName As GridColumn
        Public Shared Property FromLocationName As GridColumn
        Public Shared Property FromStockLocationStockLocationName As GridColumn
        Public Shared Property FromHandlingUnitStockLocationName As GridColumn
        Public Shared Property ToLocationName As GridColumn
        Public Shared Property ToStockLocationStockLocationName As GridColumn
        Public Shared Property ToHandlingUnitStockLocationName As GridColumn
        Public Shared Property PreSeparator128383 As GridColumn
        Public Shared Property AddedText As GridColumn
        ''' <summary>
        ''' StocktakeItemStatusName appears in all three structures, and each is a distinct Shared
        ''' property.
        ''' </summary>
        Public Shared Property StocktakeItemStatusName As GridColumn

    End Structure

#End Region

End Class
End Namespace
