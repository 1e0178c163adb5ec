' Gathers the column handles for four grids into nested Friend structures of the partial Fields
' class, one structure per grid, each made only of Shared GridColumn properties. None of these
' properties is assigned in this file, so some other code must set them before anything reads
' them. Because the properties are Shared, each one holds a single value for the whole
' application, which every Fields instance reads and overwrites alike. Each structure starts with
' the same six status columns (valid, changed, deleted, error flag, button and text), followed by
' its own data columns.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces

Namespace ServiceContract.Details
Partial Public Class Fields
    Implements IFields


#Region " ServiceContractModelGrid_Columns "

    ''' <summary>
    ''' The structure holds no instance data, so its properties are reached through the type name,
    ''' as in ServiceContractModelGrid_Columns.AssetModelID, not through a variable of this type.
    ''' </summary>
    Friend Structure ServiceContractModelGrid_Columns
        ''' <summary>
        ''' These six status properties repeat under the same names and in the same order in all
        ''' four structures, so code that handles status columns can be written in the same shape
        ''' for any of these grids.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' The data columns follow the status block, and DeleteButton comes last, as it also does
        ''' in the next two structures.
        ''' </summary>
        Public Shared Property ServiceContractID As GridColumn
        Public Shared Property ServiceContractModelID As GridColumn
        Public Shared Property AssetModelID As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure

#End Region


#Region " ModelGroupGrid_Columns "

    ''' <summary>
    ''' ServiceContractID and DeleteButton appear here too, but as separate Shared properties of
    ''' this type, so they never refer to the properties of the same name in the other structures.
    ''' </summary>
    Friend Structure ModelGroupGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property IsForeignAssetModelGroup As GridColumn
        Public Shared Property IsRepatAssetModelGroup As GridColumn
        Public Shared Property IsServiceContractModelGroup As GridColumn
        Public Shared Property ModelGroupID As GridColumn
        Public Shared Property ServiceContractID As GridColumn
        Public Shared Property ModelGroupName As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property IsDefault As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure

#End Region


#Region " ModelGroupItemGrid_Columns "

    ''' <summary>
    ''' This grid shares ClientID, IsServiceContractModelGroup, ServiceContractID and ModelGroupID
    ''' with the model group grid, but each name still has its own column reference here.
    ''' </summary>
    Friend Structure ModelGroupItemGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property ClientID As GridColumn
        Public Shared Property IsServiceContractModelGroup As GridColumn
        Public Shared Property ModelGroupItemID As GridColumn
        Public Shared Property ServiceContractID As GridColumn
        Public Shared Property ModelGroupID As GridColumn
        Public Shared Property AssetModelID As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure

#End Region


    Partial Friend Structure ServiceItemGrid_Columns
        ''' <summary>
        ''' The structure is declared Partial, so further members of it can be declared in other
        ''' declarations of ServiceItemGrid_Columns inside Fields.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property ServiceContractID As GridColumn
        Public Shared Property ServiceItemID As GridColumn
        Public Shared Property ServiceItemTypeID As GridColumn
        Public Shared Property SortOrder As GridColumn
        Public Shared Property ServiceItemTypeName As GridColumn
        Public Shared Property ServiceItemName As GridColumn
        Public Shared Property InvoiceLineTypeName As GridColumn
        Public Shared Property IsAutoDestructionApprovedOnCriticalFail As GridColumn
        Public Shared Property HasSoftwareCode As GridColumn
        Public Shared Property IsTestResultDiff As GridColumn
        Public Shared Property MinTestResultDiff As GridColumn
        Public Shared Property MaxTestResultDiff As GridColumn
        Public Shared Property IsActive As GridColumn

        ''' <summary>
        ''' These two button columns close the structure, where the other three structures end with
        ''' DeleteButton instead.
        ''' </summary>
        Public Shared Property AddServiceItemFailureCategoryButton As GridColumn
        Public Shared Property EditServiceItemButton As GridColumn
    End Structure

End Class
End Namespace
