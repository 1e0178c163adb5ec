' Validates the cached status lookup behind the pick-list-item status filter combo box, but only
' when the current user may read or write that combo box. Otherwise it reports True without
' looking at the cache.
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Namespace PickList.Details
    Module TAB_PICKLISTITEM_FILTER_DATA
        Public Property PickListItemStatusID_CACHEITEM As CacheItem
        Public Function IsValid(ByVal screenFields As Fields
        ) As Boolean

            If screenFields.PickListItem_PickListItemStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read OrElse
               screenFields.PickListItem_PickListItemStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                ' Unlike the screen's optional combo-box entries, a missing entry fails validation
                ' whenever the combo box is readable or writable.
                If PickListItemStatusID_CACHEITEM Is Nothing Then
                    Return False
                End If
                If Not APSV.DataLayer().PickListItemStatus().CacheExists(PickListItemStatusID_CACHEITEM.CacheItemID) Or PickListItemStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    PickListItemStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function
    End Module
End Namespace
