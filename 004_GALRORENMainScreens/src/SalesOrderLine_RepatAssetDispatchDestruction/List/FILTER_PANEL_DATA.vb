' Holds one application-wide cache reference for the owner client filter list and decides whether
' that reference can still be used.
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_RepatAssetDispatchDestruction.List
    ''' <summary>
    ''' Cache reference for the owner client filter list. Written after
    ''' StockLocation_StockLocation.List.
    ''' </summary>
    Module FILTER_PANEL_DATA

        Public Property CompositeOwnerClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid(ByVal fields As Fields) As Boolean
            ' The cache is checked only while the combo box is Permitted; for any other permission
            ' type the function returns True without looking at it. OrElse stops at the Nothing
            ' test, so the cache ID and expiry are read only from a real item.
            If fields.CompositeOwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Permitted AndAlso
                                                           (CompositeOwnerClientID_CACHEITEM Is Nothing OrElse
                                                            GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerInclIndustryList.CacheExists(
                                                                CompositeOwnerClientID_CACHEITEM.CacheItemID) = False OrElse
                                                            CompositeOwnerClientID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ' Expiry equal to now counts as expired.
                CompositeOwnerClientID_CACHEITEM = Nothing
                ' The reference is cleared, so later calls also return False until a caller stores
                ' a fresh item.
                Return False
            End If

            Return True
        End Function

    End Module

End Namespace
