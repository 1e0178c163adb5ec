' Holds shared references to the columns of two grids in the stocktake details screen: one grid of
' audited assets and one of stock locations with their item counts. Each grid gets a Friend
' structure whose members are all Shared GridColumn properties. There is one slot per column for
' the whole application domain rather than per Fields instance. Every slot is Nothing until
' something assigns it, so code reading a column must run after it has been set.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common

Namespace Stocktake.Details
Partial Public Class Fields
    Implements IFields

#Region "Partial Interface"
#Region "Structures"

    ''' <summary>
    ''' The structure declares no instance members, so a value of it carries no data. Its columns
    ''' are reached through the type name, for example StocktakeAssetAuditGrid_Columns.AssetID, from
    ''' anywhere in the same assembly.
    ''' </summary>
    Friend Structure StocktakeAssetAuditGrid_Columns
        ''' <summary>
        ''' The six COLUMN_ prefixed entries appear with identical names in both structures, so code
        ''' touching these columns can address either grid with the same member names.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property AssetID As GridColumn
        Public Shared Property ExpectedStockLocationID As GridColumn
        Public Shared Property FileRefID As GridColumn
        Public Shared Property HasFileRefID As GridColumn
        Public Shared Property HasReSort As GridColumn
        Public Shared Property ReSortStockLocationID As GridColumn
        Public Shared Property StocktakeAssetAuditID As GridColumn
        Public Shared Property StocktakeID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property AssetSerialNo As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        Public Shared Property ConsignmentClientName As GridColumn
        ''' <summary>
        ''' Separator entries are typed as GridColumn like the data columns, so each occupies its
        ''' own slot in the column set. Their numeric suffixes keep the names distinct.
        ''' </summary>
        Public Shared Property PreSeparator130865 As GridColumn
        Public Shared Property ExpectedStockLayerStockLocationFullName As GridColumn
        Public Shared Property ReSortStockLayerStockLocationFullName As GridColumn
        Public Shared Property PreSeparator130863 As GridColumn
        Public Shared Property StocktakeItemStatusName As GridColumn
        Public Shared Property GridDropdownButton As GridColumn
    End Structure
    ''' <summary>
    ''' Follows the same all-Shared pattern as the asset audit structure, so its slots are likewise
    ''' global and start as Nothing.
    ''' </summary>
    Friend Structure StocktakeStockLocationGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property IsNotComplete As GridColumn
        Public Shared Property StocktakeID As GridColumn
        Public Shared Property StocktakeStockLocationID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property StockLocationID As GridColumn
        Public Shared Property PostSeparator128132 As GridColumn
        Public Shared Property OriginalCount As GridColumn
        Public Shared Property PreSeparator128321 As GridColumn
        ''' <summary>
        ''' The count columns come as base counts, each followed by a related HU variant, with the
        ''' unexpected group carrying three HU variants.
        ''' </summary>
        Public Shared Property ExpectedCount As GridColumn
        Public Shared Property ExpectedInDifferentHUCount As GridColumn
        Public Shared Property MissingCount As GridColumn
        Public Shared Property MissingInMissingHUCount As GridColumn
        Public Shared Property PendingCount As GridColumn
        Public Shared Property PendingInPendingHUCount As GridColumn
        Public Shared Property UnexpectedCount As GridColumn
        Public Shared Property ExpectedInUnexpectedHUCount As GridColumn
        Public Shared Property MissingFromUnexpectedHUCount As GridColumn
        Public Shared Property PendingInUnexpectedHUCount As GridColumn
        Public Shared Property PreSeparator128434 As GridColumn
        Public Shared Property CompletedByUserInitials As GridColumn
        Public Shared Property CompletedDateTime As GridColumn
        Public Shared Property PreSeparator128345 As GridColumn
        Public Shared Property StocktakeStatusName As GridColumn
        ''' <summary>
        ''' Button columns are also plain GridColumn slots, alongside the data columns in the same
        ''' structure.
        ''' </summary>
        Public Shared Property ViewStocktakeItemsButton As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure

#End Region
#End Region


End Class
End Namespace
