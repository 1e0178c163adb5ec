' Keeps one shared cache item for the service item type filter and checks whether it can still be
' used. The check applies only when the filter combo box has Edit permission; under any other
' permission the method returns True without looking at the cache.
Namespace FailureCategory.List
Friend Module FILTER_PANEL_DATA

    Public Property ServiceItemTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem = Nothing

    Public Function IsValid(fields As Fields) As Boolean

        If fields.ServiceItemTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then

            If ServiceItemTypeID_CACHEITEM Is Nothing Then Return False

            ' Expiry exactly equal to now counts as expired. A missing or stale entry clears the
            ' property, so later calls return False at once until a new item is assigned.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceItemType.CacheExists(ServiceItemTypeID_CACHEITEM.CacheItemID) _
            Or Date.Compare(ServiceItemTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then

                ServiceItemTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If


        Return True
    End Function

End Module
End Namespace
