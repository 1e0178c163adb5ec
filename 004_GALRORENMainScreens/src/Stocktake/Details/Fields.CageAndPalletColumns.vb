' Declares two sets of named grid column slots for a stocktake details screen, one for a stock
' cage grid and one for a dispatch pallet grid. Each slot is a Shared, auto-implemented GridColumn
' property, so it holds a single reference for the whole application domain rather than one per
' form or per Fields instance. Nothing here creates or assigns a column, so every property reads
' Nothing until other code stores a GridColumn in it, and any read must come after that
' assignment. The two structures hold no instance data and serve only to group their shared
' properties.
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Main.Screens.Stocktake.Details.Fields
Imports GALROREN.Main.Screens.Stocktake.Details.StocktakeStockLocation_StockCageGrid_Columns


Namespace Stocktake.Details
    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        'Grid column definitions are contained here
        Friend Structure StocktakeStockLocation_StockCageGrid_Columns
            ''' <summary>
            ''' The SuppressMessage attribute on each property only silences the CA1811 code
            ''' analysis rule about uncalled code and has no effect at run time. Because the
            ''' structure is Friend, these properties are reachable only from inside this assembly
            ''' even though each one is declared Public.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_ISVALID As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_HASCHANGED As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_ISDELETED As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_ERRORFLAG As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' The six COLUMN_ slots above form a status block that the pallet structure repeats
            ''' under identical names; from here on the properties are the cage grid's data,
            ''' separator and button columns.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property IsNotComplete As GridColumn
            ''' <summary>
            ''' Because these are Shared, any code that assigns StockLocationID replaces the one
            ''' reference every reader sees, including readers on another open instance of the
            ''' screen.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property StockLocationID As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property StocktakeID As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property StocktakeStockLocationID As GridColumn
            ''' <summary>
            ''' TempStockCageStockLocationID, together with ParentStockLocationFullName and
            ''' TempStockCageStockLocationName further down, appears only in this cage set and has
            ''' no counterpart in the pallet structure.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property TempStockCageStockLocationID As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property TrafficLightID As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property StockLocationName As GridColumn
            ''' <summary>
            ''' Separator names such as PreSeparator130873 are used as they stand; each is its own
            ''' property, so separators with different suffixes never share a column reference.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PreSeparator130873 As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property LocationName As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property ParentStockLocationFullName As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PostSeparator130874 As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property TempStockCageStockLocationName As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PostSeparator130490 As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property OriginalCount As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PostSeparator128324 As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property ExpectedCount As GridColumn
            ''' <summary>
            ''' FoundInAssetAuditCount exists only in the cage set; the pallet set declares
            ''' OriginalCount, ExpectedCount, MissingCount, UnexpectedCount and PendingCount but not
            ''' this one, so code that handles both grids cannot assume it is present.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property FoundInAssetAuditCount As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property MissingCount As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property UnexpectedCount As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PendingCount As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PostSeparator128326 As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property CompletedByUserInitials As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property CompletedDateTime As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PreSeparator128346 As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property StocktakeStatusName As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property ViewStocktakeAssetButton As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property DeleteButton As GridColumn
            ''' <summary>
            ''' GridDropdownButton is the last cage slot and has no counterpart in the pallet set
            ''' below.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property GridDropdownButton As GridColumn
        End Structure

        ''' <summary>
        ''' Holds the pallet grid's column slots under the same rules as the cage set: shared,
        ''' Friend, and Nothing until assigned. Members with matching names in the two structures
        ''' are separate properties, so assigning the cage structure's DeleteButton leaves the
        ''' pallet DeleteButton unchanged, and each grid's set must be filled on its own.
        ''' </summary>
        Friend Structure StocktakeStockLocation_DispatchPalletGrid_Columns
            ''' <summary>
            ''' These status slots repeat the cage set's COLUMN_ names exactly yet hold their own
            ''' references, so the structure name alone decides which grid a reference such as
            ''' COLUMN_ERRORTEXT belongs to.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_ISVALID As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_HASCHANGED As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_ISDELETED As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_ERRORFLAG As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property COLUMN_ERRORTEXT As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property IsNotComplete As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property StockLocationID As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property StocktakeID As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property StocktakeStockLocationID As GridColumn
            ''' <summary>
            ''' TrafficLightID and StockLocationName are declared in both sets, but here they follow
            ''' StocktakeStockLocationID directly, because this set has no
            ''' TempStockCageStockLocationID slot.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property TrafficLightID As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property StockLocationName As GridColumn
            ''' <summary>
            ''' PreSeparator134712 and the other numbered separators in this set have suffixes that
            ''' differ from those in the cage set, so no separator slot name is shared between the
            ''' two structures.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PreSeparator134712 As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property LocationName As GridColumn
            ''' <summary>
            ''' OriginalCount follows LocationName directly here, without the
            ''' ParentStockLocationFullName, TempStockCageStockLocationName and extra separator
            ''' slots that sit between them in the cage set.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property OriginalCount As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PostSeparator134718 As GridColumn
            ''' <summary>
            ''' This count group matches the cage set's counts except that FoundInAssetAuditCount is
            ''' absent, so a lookup by that name succeeds only on the cage structure.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property ExpectedCount As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property MissingCount As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property UnexpectedCount As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PendingCount As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PostSeparator134719 As GridColumn
            ''' <summary>
            ''' The completion slots and StocktakeStatusName keep the same names and relative order
            ''' as in the cage set, with a separator slot before the status name in both.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property CompletedByUserInitials As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property CompletedDateTime As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property PreSeparator134713 As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property StocktakeStatusName As GridColumn
            'Button
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property EditStockLocation_DispatchPalletButton As GridColumn
            ''' <summary>
            ''' ViewStocktakeAssetButton and DeleteButton are the only button slots both grids
            ''' declare; the edit button above exists only in the pallet set, while the cage set's
            ''' GridDropdownButton has no pallet counterpart.
            ''' </summary>
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property ViewStocktakeAssetButton As GridColumn
            <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Shared Property DeleteButton As GridColumn
        End Structure

    End Class
End Namespace
