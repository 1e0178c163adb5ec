' Keeps the data-layer cache entries that back each filter combo box of the batch destruction
' approval panel, and decides whether those entries can still be reused. Each of the eleven
' CacheItem properties is a Module member, so one copy is shared by every caller in the
' application rather than held per form. IsValid checks the filters in a fixed order. It looks
' only at filters whose combo box the current user holds with FULL_PERMISSION, and it returns
' False as soon as one entry is missing, gone from its data-layer cache or expired. A True result
' means every permitted filter's entry is present and current.
Namespace SalesOrderLine_BatchDestructionApproval.Details
Friend Module FILTER_PANEL_DATA
    ''' <summary>
    ''' ConsignmentClientID and OriginatorClientID are both checked against the Client_SimpleList
    ''' cache, while CompositeOwnerClientID is checked against Client_OwnerList.
    ''' </summary>
    Public Property ConsignmentClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Property AssetTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Property LocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Property OriginatorClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Property FilterAssetMatchTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Property AssetStatusID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Property CompositeOwnerClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Property AssetModelID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Property ManufacturerID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Property ServiceContractID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Property CriticalFailureCategoryID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Filters without FULL_PERMISSION are skipped entirely, so their entries may be Nothing or
    ''' stale and still pass. Checking stops at the first failure, so entries after it are neither
    ''' checked nor cleared on that call. Example: if AssetTypeID_CACHEITEM has expired, it is set
    ''' to Nothing and False is returned before the Location filter or any later filter is looked
    ''' at.
    ''' </summary>
    Public Function IsValid(
        fields As Fields
    ) As Boolean

        ' The permission gate decides whether this filter's entry matters at all; a user with
        ' lesser permission on this combo box never triggers the checks below.
        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_PERMISSION Then

            ' Under full permission, a Nothing entry means no CacheItem has been stored yet, or an
            ' earlier call cleared it.
            If ConsignmentClientID_CACHEITEM Is Nothing Then
                Return False
            End If

            ' Either condition is enough to reject the entry. The >= comparison means an entry
            ' whose ExpiryDateTime equals the current time already counts as expired.
            If GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False OrElse Date.Now >= ConsignmentClientID_CACHEITEM.ExpiryDateTime Then
                ' Clearing the property makes later calls fail fast at the Nothing check until a
                ' new CacheItem is assigned.
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If

        End If

        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_PERMISSION Then

            If AssetTypeID_CACHEITEM Is Nothing Then
                Return False
            End If

            If GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) = False OrElse Date.Now >= AssetTypeID_CACHEITEM.ExpiryDateTime Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If

        End If

        If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_PERMISSION Then

            If LocationID_CACHEITEM Is Nothing Then
                Return False
            End If

            If GALROREN.Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) = False OrElse Date.Now >= LocationID_CACHEITEM.ExpiryDateTime Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If

        End If

        If fields.OriginatorClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_PERMISSION Then

            If OriginatorClientID_CACHEITEM Is Nothing Then
                Return False
            End If

            If GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(OriginatorClientID_CACHEITEM.CacheItemID) = False OrElse Date.Now >= OriginatorClientID_CACHEITEM.ExpiryDateTime Then
                OriginatorClientID_CACHEITEM = Nothing
                Return False
            End If

        End If

        If fields.FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_PERMISSION Then

            If FilterAssetMatchTypeID_CACHEITEM Is Nothing Then
                Return False
            End If

            If GALROREN.Common.Helpers.APSV.DataLayer.AssetMatchType.CacheExists(FilterAssetMatchTypeID_CACHEITEM.CacheItemID) = False OrElse Date.Now >= FilterAssetMatchTypeID_CACHEITEM.ExpiryDateTime Then
                FilterAssetMatchTypeID_CACHEITEM = Nothing
                Return False
            End If

        End If

        If fields.AssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_PERMISSION Then

            If AssetStatusID_CACHEITEM Is Nothing Then
                Return False
            End If

            If GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.CacheExists(AssetStatusID_CACHEITEM.CacheItemID) = False OrElse Date.Now >= AssetStatusID_CACHEITEM.ExpiryDateTime Then
                AssetStatusID_CACHEITEM = Nothing
                Return False
            End If

        End If

        If fields.CompositeOwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_PERMISSION Then

            If CompositeOwnerClientID_CACHEITEM Is Nothing Then
                Return False
            End If

            ' Composite owner uses the owner list cache rather than the simple client list that
            ' the consignment and originator filters use.
            If GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(CompositeOwnerClientID_CACHEITEM.CacheItemID) = False OrElse Date.Now >= CompositeOwnerClientID_CACHEITEM.ExpiryDateTime Then
                CompositeOwnerClientID_CACHEITEM = Nothing
                Return False
            End If

        End If

        If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_PERMISSION Then

            If AssetModelID_CACHEITEM Is Nothing Then
                Return False
            End If

            If GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) = False OrElse Date.Now >= AssetModelID_CACHEITEM.ExpiryDateTime Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If

        End If

        If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_PERMISSION Then

            If ManufacturerID_CACHEITEM Is Nothing Then
                Return False
            End If

            If GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) = False OrElse Date.Now >= ManufacturerID_CACHEITEM.ExpiryDateTime Then
                ManufacturerID_CACHEITEM = Nothing
                Return False
            End If

        End If

        If fields.ServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_PERMISSION Then

            If ServiceContractID_CACHEITEM Is Nothing Then
                Return False
            End If

            If GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) = False OrElse Date.Now >= ServiceContractID_CACHEITEM.ExpiryDateTime Then
                ServiceContractID_CACHEITEM = Nothing
                Return False
            End If

        End If

        ' Last filter in the order, so it is checked only when all ten earlier permitted filters
        ' have passed.
        If fields.CriticalFailureCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_PERMISSION Then

            If CriticalFailureCategoryID_CACHEITEM Is Nothing Then
                Return False
            End If

            If GALROREN.Common.Helpers.APSV.DataLayer.FailureCategory_List.CacheExists(CriticalFailureCategoryID_CACHEITEM.CacheItemID) = False OrElse Date.Now >= CriticalFailureCategoryID_CACHEITEM.ExpiryDateTime Then
                CriticalFailureCategoryID_CACHEITEM = Nothing
                Return False
            End If

        End If

        ' Also reached when no combo box has FULL_PERMISSION; in that case True is returned
        ' without any entry being checked.
        Return True

    End Function

End Module
End Namespace
