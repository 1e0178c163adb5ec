' Checks whether the cached lists behind this screen's two filter combo boxes can still be reused.
' IsValid looks only at filters whose combo box is read-only; for each of those, the cache
' reference must be set, the data layer must still hold that cache, and its expiry must lie in the
' future. A stale reference is set back to Nothing, so the next call sees it as missing.
Imports RalnoRo.WinForms.Controls.Base

Namespace SalesOrderLine_ServiceContractReqSummary.List
''' <summary>
''' Cache references for the two filter lists (consignment client, asset type). Written after
''' SalesOrderLine_ForeignAssetDecisionReview.List.FILTER_PANEL_DATA, with only this screen's filters.
''' </summary>
Module FILTER_PANEL_DATA

    Public Property ConsignmentClientID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property AssetTypeID_CACHEITEM As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' The client filter is checked first and returns at once on failure, so in that case a stale
    ''' asset type reference is neither checked nor cleared.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        If CType(fields.ConsignmentClientIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
            If ConsignmentClientID_CACHEITEM Is Nothing Then
                Return False
            ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Now Then
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CType(fields.AssetTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
            If AssetTypeID_CACHEITEM Is Nothing Then
                Return False
            ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Now Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function

End Module
End Namespace
