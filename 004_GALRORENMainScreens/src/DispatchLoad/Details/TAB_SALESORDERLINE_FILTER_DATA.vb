Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Security

Namespace DispatchLoad.Details
    ''' <summary>
    ''' Holds no main cache item; only the three filter combo lists decide validity, checked in
    ''' order.
    ''' </summary>
    Friend Module TAB_SALESORDERLINE_FILTER_DATA
#Region "CACHE ITEM - Child lists of data"

#Region "CACHE ITEM - FK AssetTypeID Combo List DATA"
        Public Property AssetTypeID_CACHEITEM As CacheItem

#End Region

#Region "CACHE ITEM - FK AssetModelID Combo List DATA"
        Public Property AssetModelID_CACHEITEM As CacheItem

#End Region

#Region "CACHE ITEM - FK DispatchToClientID Combo List DATA"
        Public Property DispatchToClientID_CACHEITEM As CacheItem

#End Region

#End Region

#Region "CACHE ITEM - Data validation"
        'How do we know that cache is "dirty" and needs re-querying?
        '  1. Date/time has passed the cutoff expiry time
        '  2. Data in cache has changed - can be tested using the check SQL. If this test query returns <> cached data source, its
        '     know that there is a change and re-query to update. (e.g. A new record is added and will be brought back in the next pull).
        Public Function IsValid(fields As Fields) As Boolean
            'Validate any cache items assigned to combo box fields -----------------------------------------------------------------------------------------------------------------
            'NOTE! Only need to validate  data for lookups. Field (ComboBox) initialisation must be done EVERYTIME.
            '       Hence no population of comboboxes here like DropdownList tables.
            '       Only any cached values assigned specifically to comboboxes for lookups or FK id's for comboboxdropdown columns will be checked here.

#Region "AssetTypeID"
            ' Checks apply only to filters the user can edit; with any other permission the list
            ' is skipped, even if it is stale or missing.
            If fields.SalesOrderLine_AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                ' For an editable filter a missing item fails, so its list must be loaded.
                If AssetTypeID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or Date.Compare(AssetTypeID_CACHEITEM.ExpiryDateTime, Date.Now()) <= 0 Then
                    AssetTypeID_CACHEITEM = Nothing
                    ' Returning here skips the asset model and client checks, so those items are
                    ' neither validated nor cleared on this call.
                    Return False
                End If
            End If
#End Region

#Region "AssetModelID"
            If fields.SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                If AssetModelID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or Date.Compare(AssetModelID_CACHEITEM.ExpiryDateTime, Date.Now()) <= 0 Then
                    AssetModelID_CACHEITEM = Nothing
                    Return False
                End If
            End If
#End Region

#Region "DispatchToClientID"
            ' Uses the same data layer check as the dispatch pallet filter's client list, but this
            ' item is held separately in this module.
            If fields.SalesOrderLine_DispatchToClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                If DispatchToClientID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not Helpers.APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheExists(DispatchToClientID_CACHEITEM.CacheItemID) Or Date.Compare(DispatchToClientID_CACHEITEM.ExpiryDateTime, Date.Now()) <= 0 Then
                    DispatchToClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If
#End Region

            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------

            Return True

        End Function
#End Region


    End Module
End Namespace
