' Declares column sets for three model group grids, one for foreign asset items, one for repat
' asset groups and one for repat asset items. Each set is a structure made only of Shared
' GridColumn properties, so it works as a named holder rather than a value to create. Every set
' starts with the same six COLUMN_ status columns for validity, change, deletion and error
' display. Each set ends with DeleteButton. All these properties stay Nothing until other code
' assigns them.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids

Namespace Client.Details
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Foreign asset item grid: marks rows with IsForeignAssetModelGroup and uses IsNotDefault,
        ''' not IsDefault.
        ''' </summary>
        Friend Structure ModelGroupItem_ForeignAssetGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' Fields from here down to AssetModelID tie an item row to its client, asset type,
            ''' model group and asset model.
            ''' </summary>
            Public Shared Property ClientID As GridColumn
            Public Shared Property IsForeignAssetModelGroup As GridColumn
            Public Shared Property IsNotDefault As GridColumn
            Public Shared Property ModelGroupItemID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property ModelGroupID As GridColumn
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure

        ''' <summary>
        ''' Repat asset group grid: this is the only set with a ModelGroupName, ServiceContractID,
        ''' IsActive and IsDefault. It also carries both the foreign and repat flags.
        ''' </summary>
        Friend Structure ModelGroup_RepatAssetGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientID As GridColumn
            ''' <summary>
            ''' Both group kind flags sit side by side here, while each item set has only its own
            ''' flag.
            ''' </summary>
            Public Shared Property IsForeignAssetModelGroup As GridColumn
            Public Shared Property IsRepatAssetModelGroup As GridColumn
            Public Shared Property ModelGroupID As GridColumn
            Public Shared Property ServiceContractID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property ModelGroupName As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property IsDefault As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure

        ''' <summary>
        ''' Repat asset item grid: it has the same key columns as the foreign item set, with
        ''' IsRepatAssetModelGroup in place of IsForeignAssetModelGroup.
        ''' </summary>
        Friend Structure ModelGroupItem_RepatAssetGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientID As GridColumn
            ''' <summary>
            ''' Item sets use IsNotDefault, while the group set uses IsDefault.
            ''' </summary>
            Public Shared Property IsNotDefault As GridColumn
            Public Shared Property IsRepatAssetModelGroup As GridColumn
            Public Shared Property ModelGroupItemID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property ModelGroupID As GridColumn
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure
    End Class
End Namespace
