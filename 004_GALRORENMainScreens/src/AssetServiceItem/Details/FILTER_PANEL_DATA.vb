' Keeps a module-wide cache entry for the service item type filter and checks whether it is
' usable. The entry is only required when the combo box has Read permission; otherwise the check
' passes.
Namespace AssetServiceItem.Details
Friend Module FILTER_PANEL_DATA
  Public Property ServiceItemTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

  Public Function IsValid(ByVal fields As Fields) As Boolean
    If fields.ServiceItemTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
      If ServiceItemTypeID_CACHEITEM Is Nothing Then
        Return False
      ElseIf (Not (GALROREN.Common.Helpers.APSV.DataLayer.ServiceItemType.CacheExists(ServiceItemTypeID_CACHEITEM.CacheItemID)) Or ServiceItemTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        ServiceItemTypeID_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True
  End Function
End Module
End Namespace
