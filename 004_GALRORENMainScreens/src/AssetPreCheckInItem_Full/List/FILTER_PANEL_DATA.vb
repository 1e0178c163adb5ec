' Tracks one shared cache entry for each filter drop-down of the pre-check-in item list and
' decides whether all of them can be reused. IsValid walks the seven filter combo boxes in a fixed
' order and checks only those whose current permission is Visible, so a filter without that
' permission never forces a reload. The first checked filter whose entry is missing, absent from
' its data layer cache or expired makes the whole check fail. A stale entry is cleared as a side
' effect, so the caller knows to rebuild it.
Imports GALROREN.Common
Imports GALROREN.Common.DTO
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security

Namespace AssetPreCheckInItem_Full.List
Module FILTER_PANEL_DATA

#Region "Properties"

  ''' <summary>
  ''' Each entry is module-level, so it is shared by every caller of this module and keeps its value
  ''' between calls until IsValid clears it.
  ''' </summary>
  Public Property FilterAssetPreCheckInStatusID_CACHEITEM As DAL.Framework.CacheItem
  ''' <summary>
  ''' The added-by and checked-in-by entries are both checked against the same user simple-list
  ''' cache but are held separately.
  ''' </summary>
  Public Property AddedByUID_CACHEITEM As DAL.Framework.CacheItem
  Public Property ConsignmentClientID_CACHEITEM As DAL.Framework.CacheItem
  Public Property ReturnReasonID_CACHEITEM As DAL.Framework.CacheItem
  Public Property CheckedInByUID_CACHEITEM As DAL.Framework.CacheItem
  Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem
  Public Property AssetModelID_CACHEITEM As DAL.Framework.CacheItem

#End Region

#Region "Functions"

  Public Function IsValid(fields As Fields) As Boolean

    If CType(fields.FilterAssetPreCheckInStatusIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
      If FilterAssetPreCheckInStatusID_CACHEITEM Is Nothing Then Return False
      ' Expiry is inclusive: an entry whose ExpiryDateTime equals Date.Now counts as expired.
      ' OrElse skips the expiry read once the cache is known to be missing.
      If Helpers.APSV.DataLayer.AssetPreCheckInStatus.CacheExists(FilterAssetPreCheckInStatusID_CACHEITEM.CacheItemID) = False OrElse FilterAssetPreCheckInStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ' Filters after this one are not examined once a check fails, so their entries keep their
        ' values even if they are also stale.
        FilterAssetPreCheckInStatusID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If CType(fields.AddedByUIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
      If AddedByUID_CACHEITEM Is Nothing Then Return False
      If Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(AddedByUID_CACHEITEM.CacheItemID) = False OrElse AddedByUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        AddedByUID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If CType(fields.ConsignmentClientIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
      If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
      If Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False OrElse ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ConsignmentClientID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If CType(fields.ReturnReasonIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
      If ReturnReasonID_CACHEITEM Is Nothing Then Return False
      If Helpers.APSV.DataLayer.ReturnReason.CacheExists(ReturnReasonID_CACHEITEM.CacheItemID) = False OrElse ReturnReasonID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ReturnReasonID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If CType(fields.CheckedInByUIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
      If CheckedInByUID_CACHEITEM Is Nothing Then Return False
      If Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(CheckedInByUID_CACHEITEM.CacheItemID) = False OrElse CheckedInByUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        CheckedInByUID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If CType(fields.AssetTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
      If AssetTypeID_CACHEITEM Is Nothing Then Return False
      If Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) = False OrElse AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        AssetTypeID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If CType(fields.AssetModelIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
      If AssetModelID_CACHEITEM Is Nothing Then Return False
      If Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) = False OrElse AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        AssetModelID_CACHEITEM = Nothing
        Return False
      End If
    End If

    ' Reached only when every visible filter passed; if no filter is visible, the result is True.
    Return True
  End Function

#End Region

End Module
End Namespace
