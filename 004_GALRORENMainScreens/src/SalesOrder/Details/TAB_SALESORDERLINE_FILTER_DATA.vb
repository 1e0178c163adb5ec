Namespace SalesOrder.Details

    ''' <summary>
    ''' Cache items of the SalesOrderLine tab's filter combo boxes. Only visible filters are checked, and a visible filter with no item is not valid
    ''' (as in the filter panels of the list screens).
    ''' Written from its callers in this folder (DataBinder, BusinessLogic, Configuration.ShowScreen).
    ''' An item that is gone from the data layer or has expired is cleared and makes IsValid False.
    ''' </summary>
    Friend Module TAB_SALESORDERLINE_FILTER_DATA

        Public Property FilterAssetMatchTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property AssetStatusID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property OriginalServiceContractID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid(fields As Fields) As Boolean
            If fields.SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.IsVisible Then
                If FilterAssetMatchTypeID_CACHEITEM Is Nothing Then Return False
                If (APSV.DataLayer.AssetMatchType.CacheExists(FilterAssetMatchTypeID_CACHEITEM.CacheItemID) = False Or FilterAssetMatchTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    FilterAssetMatchTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.SalesOrderLine_AssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.IsVisible Then
                If AssetStatusID_CACHEITEM Is Nothing Then Return False
                If (APSV.DataLayer.AssetStatus.CacheExists(AssetStatusID_CACHEITEM.CacheItemID) = False Or AssetStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    AssetStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.SalesOrderLine_OriginalServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.IsVisible Then
                If OriginalServiceContractID_CACHEITEM Is Nothing Then Return False
                If (APSV.DataLayer.ServiceContract_BySalesOrderID.CacheExists(OriginalServiceContractID_CACHEITEM.CacheItemID) = False Or OriginalServiceContractID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    OriginalServiceContractID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

    End Module

End Namespace
