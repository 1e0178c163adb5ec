' Holds module-wide cache handles for the lookup lists behind five filter combo boxes, and checks
' whether they can still be reused. IsValid checks the combos in a fixed order and only looks at
' those whose permission type is ALLOW_BY_PERMISSION. For each of those, the stored cache item
' must be set, must still exist in its data-layer cache, and must expire after the current time.
' The first failed check clears that handle and returns False, so the combos after it are not
' checked on that call.
Imports GALROREN.Common.Constant
Imports GALROREN.Common
Imports APSV = GALROREN.Common.Helpers.APSV

Namespace SalesOrderLine_Report.Details

    Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Module members have one shared value per process, so every caller sees the same five
        ''' handles, and IsValid can reset any of them to Nothing.
        ''' </summary>
        Public Property ConsignmentClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property AssetTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property AssetModelID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property FilterServiceTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property FilterServiceContractID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem


        Public Function IsValid(ByVal fields As Fields) As Boolean

            ' Combos with any other permission type skip their check, so their cache item may be
            ' Nothing without making the panel invalid.
            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ALLOW_BY_PERMISSION Then
                If IsNothing(ConsignmentClientID_CACHEITEM) Then Return False
                ' Date.Compare returning 0 counts as expired: an expiry of 10:00:00 checked at
                ' exactly 10:00:00 fails. Clearing the handle makes later calls stop at the
                ' Nothing check until a new item is assigned.
                If (False = APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID)) OrElse (Date.Compare(ConsignmentClientID_CACHEITEM.ExpiryDateTime, System.DateTime.Now) <= 0) Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ALLOW_BY_PERMISSION Then
                If IsNothing(AssetTypeID_CACHEITEM) Then Return False
                If (False = APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID)) OrElse (Date.Compare(AssetTypeID_CACHEITEM.ExpiryDateTime, System.DateTime.Now) <= 0) Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ALLOW_BY_PERMISSION Then
                If IsNothing(AssetModelID_CACHEITEM) Then Return False
                If (False = APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID)) OrElse (Date.Compare(AssetModelID_CACHEITEM.ExpiryDateTime, System.DateTime.Now) <= 0) Then
                    AssetModelID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            If fields.FilterServiceTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ALLOW_BY_PERMISSION Then
                If IsNothing(FilterServiceTypeID_CACHEITEM) Then Return False
                ' This list is checked through ServiceType, not a SimpleList class, so its cache
                ' item ID must come from that same data layer.
                If (False = APSV.DataLayer.ServiceType.CacheExists(FilterServiceTypeID_CACHEITEM.CacheItemID)) OrElse (Date.Compare(FilterServiceTypeID_CACHEITEM.ExpiryDateTime, System.DateTime.Now) <= 0) Then
                    FilterServiceTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            If fields.FilterServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ALLOW_BY_PERMISSION Then
                If IsNothing(FilterServiceContractID_CACHEITEM) Then Return False
                If (False = APSV.DataLayer.ServiceContract_SimpleList.CacheExists(FilterServiceContractID_CACHEITEM.CacheItemID)) OrElse (Date.Compare(FilterServiceContractID_CACHEITEM.ExpiryDateTime, System.DateTime.Now) <= 0) Then
                    FilterServiceContractID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            ' With no combo at ALLOW_BY_PERMISSION, this is reached and returns True even when all
            ' five handles are Nothing.
            Return True
        End Function

    End Module
End Namespace
