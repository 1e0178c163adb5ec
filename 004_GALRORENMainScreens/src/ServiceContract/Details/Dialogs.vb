' Holds shared column references for three service contract grids and per-grid cache slots with
' expiry checks. The structures only declare Shared GridColumn properties, so one set of column
' objects serves the whole application, and whatever assigns them also defines what every reader
' of these properties sees. Each module pairs a CacheItem property with an IsValid function.
' IsValid returns False when the slot is empty, when the data layer no longer holds the entry, or
' when it has expired, and in the last two cases it also sets the slot to Nothing. After that,
' every later call fails at the first check until a new CacheItem is assigned.
Imports APSV = GALROREN.Common.Helpers.APSV

Namespace ServiceContract.Details

Partial Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Dialogs"
    Partial Friend Structure ServiceItemGrid_Columns

        ''' <summary>
        ''' These are Shared members of a structure, so no instance is ever needed and a value set
        ''' here is visible to every grid that reads these columns.
        ''' </summary>
        Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_SORTORDERUPBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_SORTORDERDOWNBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Columns for the failure-category rows shown beneath each service item. This matches the
        ''' ChildCacheItem slot in ServiceItemGrid_DATA, which is checked against the
        ''' failure-category list cache.
        ''' </summary>
        Public Structure Child

            Public Shared Property ServiceContractID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ServiceItemFailureCategoryID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ServiceItemID As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property FailureCode As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property FailureCategoryName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property FailureTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsRepairable As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsPhotoReqOnNonRepairableFailure As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsWarranty As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property WarrantyYear As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsInvoiceAsMajorRepair As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsInvoiceAsPaintRepairBoss As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsInvoiceAsPaintRepairCannister As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property EditServiceItemFailureCategoryButton As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure

    End Structure

    ''' <summary>
    ''' The COLUMN_ prefixed properties form a row-state group, and the rest are data columns.
    ''' ServiceContractFileGrid_Columns below repeats the same six-column row-state group.
    ''' </summary>
    Friend Structure ServiceContractItemGrid_Columns

        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' IsActive and IsNotActive are two separate columns, so each one has to be assigned on its
        ''' own.
        ''' </summary>
        Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNotActive As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property ServiceContractID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ServiceContractItemID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AddedText As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property RemovedText As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure

    Friend Structure ServiceContractFileGrid_Columns

        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property FileRefID As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property ServiceContractFileID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ServiceContractID As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property FileRefFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property LastUpdatedText As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property ExtOpenFileButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure

#End Region

End Class

''' <summary>
''' Module members are Shared, so there is one cache slot for the screen across the whole
''' application, not one per open form.
''' </summary>
Friend Module SCREENDATA


#Region "CACHE"

#Region "Cache Validation"

    Public Function IsValid() As Boolean
        ' Assigning True first means that any path reaching End Function without a Return False
        ' yields True.
        IsValid = True

        If CacheItem Is Nothing Then Return False
        ' Or does not short-circuit, so CacheExists is called even when the expiry test alone
        ' would fail. An entry whose ExpiryDateTime equals Date.Now already counts as expired.
        If APSV.DataLayer.ServiceContract.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the slot means the next IsValid call returns False at the Nothing check
            ' without querying the data layer.
            CacheItem = Nothing
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Assigned from outside this module. IsValid only reads it or clears it.
    ''' </summary>
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

#End Region

End Module

Friend Module ServiceContractModelGrid_DATA


#Region "CACHE"

#Region "Cache Validation"

    Public Function IsValid() As Boolean
        IsValid = True
        If CacheItem Is Nothing Then Return False
        ' In a single-line If, every colon-separated statement after Then belongs to the If.
        ' Return False therefore runs only when the condition holds, and does so after the slot is
        ' cleared.
        If APSV.DataLayer.ServiceContractModel.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then CacheItem = Nothing : Return False
        ' A dependent slot that is Nothing is skipped and counts as valid, unlike an empty main
        ' CacheItem, which fails. Because the main entry is checked first, a stale main entry
        ' returns before this dependent slot is examined or cleared.
        If AssetModelID_CACHEITEM IsNot Nothing Then If APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) = False Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then AssetModelID_CACHEITEM = Nothing : Return False
    End Function


#End Region

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Optional lookup cache. It is validated against the AssetModel_SimpleList data layer cache.
    ''' </summary>
    Public Property AssetModelID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem


#End Region

End Module

Friend Module ModelGroupGrid_DATA


#Region "CACHE"

#Region "Cache Validation"

    Public Function IsValid() As Boolean
        IsValid = True
        If CacheItem Is Nothing Then Return False
        ' The same check as SCREENDATA, written in the single-line form.
        If APSV.DataLayer.ModelGroup.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then CacheItem = Nothing : Return False
    End Function


#End Region

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem


#End Region

End Module

Friend Module ModelGroupItemGrid_DATA


#Region "CACHE"

#Region "Cache Validation"

    Public Function IsValid() As Boolean
        IsValid = True
        If CacheItem Is Nothing Then Return False
        If APSV.DataLayer.ModelGroupItem.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then CacheItem = Nothing : Return False
        ' Dependents are checked in order. If ModelGroupID_CACHEITEM is stale, it is cleared and
        ' the call returns, leaving AssetModelID_CACHEITEM unexamined until the next call.
        If ModelGroupID_CACHEITEM IsNot Nothing Then If APSV.DataLayer.ModelGroup.CacheExists(ModelGroupID_CACHEITEM.CacheItemID) = False Or ModelGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then ModelGroupID_CACHEITEM = Nothing : Return False
        ' In this module, AssetModelID_CACHEITEM is validated against the ServiceContractModel
        ' data layer cache.
        If AssetModelID_CACHEITEM IsNot Nothing Then If APSV.DataLayer.ServiceContractModel.CacheExists(AssetModelID_CACHEITEM.CacheItemID) = False Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then AssetModelID_CACHEITEM = Nothing : Return False
    End Function


#End Region

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Optional. When it is Nothing, IsValid does not consult it.
    ''' </summary>
    Public Property ModelGroupID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem


    Public Property AssetModelID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem


#End Region

End Module

Friend Module ServiceItemGrid_DATA


#Region "CACHE"

#Region "Cache Validation"

    Public Function IsValid() As Boolean
        IsValid = True

        If CacheItem Is Nothing Then Return False
        If APSV.DataLayer.ServiceItem_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then CacheItem = Nothing : Return False
        ' ChildCacheItem is optional. When it is set, it must still exist in the failure-category
        ' list cache and be unexpired, otherwise only the child slot is cleared and the main
        ' CacheItem is kept.
        If ChildCacheItem IsNot Nothing Then If APSV.DataLayer.ServiceItemFailureCategory_List.CacheExists(ChildCacheItem.CacheItemID) = False Or ChildCacheItem.ExpiryDateTime <= Date.Now Then ChildCacheItem = Nothing : Return False
    End Function

#End Region

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Cache slot for the child failure-category rows, separate from the service item list held in
    ''' CacheItem.
    ''' </summary>
    Public Property ChildCacheItem As GALROREN.Common.DAL.Framework.CacheItem

#End Region

End Module
End Namespace
