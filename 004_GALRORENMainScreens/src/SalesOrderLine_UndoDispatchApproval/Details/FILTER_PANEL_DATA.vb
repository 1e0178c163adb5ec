' Keeps one cache item for each filter combo box on the panel and decides whether they can all
' still be reused. IsValid walks the eight combos in a fixed order. For each combo whose
' permission is Enabled, the matching item must be set, must still exist in its data layer cache
' and must not have reached its expiry. The first failing check clears only that item and returns
' False, so the items after it are not inspected on that call. The properties belong to a module,
' so every caller shares them.
Namespace SalesOrderLine_UndoDispatchApproval.Details
Module FILTER_PANEL_DATA

    ' Summary
    ' -------
    ' This is where we declare all of the variables that we store in the cache.

#Region " Cache Variables "
    ''' <summary>
    ''' A value of Nothing means that combo has no cached list. Code outside this module sets these
    ''' items, and IsValid may reset them to Nothing.
    ''' </summary>
    Public Property ConsignmentClientID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property AssetTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property AssetModelID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property LocationID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property DispatchApprovedByUID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property ManufacturerID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property CriticalFailureCategoryID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property RepatAssetDecisionID_CACHEITEM As Common.DAL.Framework.CacheItem
#End Region

#Region " Is Valid Function "
    ''' <summary>
    ''' Returns True only when every enabled combo has a live item. For example, if the asset type
    ''' combo is enabled and its item expired one second ago, the expiry test sets that item to
    ''' Nothing and the function returns False, even when the client item is still fine.
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean

        ' 1.  Checks whether the data in the cache is missing or has been marked for deletion.

        ' As you can see from these checks, we want to avoid performing a database query to check whether the cache
        ' data still exists if possible.   So we avoid this check if we already know the data is not in the cache.

#Region " Combo Boxes "

        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            ' This test must come before the CacheExists call, because that call reads CacheItemID
            ' and would fail on Nothing.
            If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
            ' VB's Or does not short-circuit, so CacheExists runs even when the expiry has already
            ' passed. An expiry exactly equal to Now counts as expired.
            If Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ' Clearing the item makes the next call stop at the Nothing test without querying
                ' the cache.
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' Each block pairs one combo with its own data layer class. A new combo needs its own
        ' property, plus a block here that uses the matching CacheExists.
        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If AssetTypeID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) = False Or AssetTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' Blocks run in this order, and the method returns at the first failure. If both the asset
        ' type item and the asset model item are stale, only the asset type item is cleared on
        ' this call.
        If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If AssetModelID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) = False Or AssetModelID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If LocationID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) = False Or LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.DispatchApprovedByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If DispatchApprovedByUID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(DispatchApprovedByUID_CACHEITEM.CacheItemID) = False Or DispatchApprovedByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                DispatchApprovedByUID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If ManufacturerID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) = False Or ManufacturerID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ManufacturerID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.CriticalFailureCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If CriticalFailureCategoryID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.FailureCategory_List.CacheExists(CriticalFailureCategoryID_CACHEITEM.CacheItemID) = False Or CriticalFailureCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                CriticalFailureCategoryID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.RepatAssetDecisionIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If RepatAssetDecisionID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheExists(RepatAssetDecisionID_CACHEITEM.CacheItemID) = False Or RepatAssetDecisionID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                RepatAssetDecisionID_CACHEITEM = Nothing
                Return False
            End If
        End If

#End Region

        ' Also reached when no combo is enabled. In that case the method returns True without any
        ' cache lookup.
        Return True

    End Function
#End Region

End Module
End Namespace
