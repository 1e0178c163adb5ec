Namespace RepatAssetAction.List
Friend Module FILTER_PANEL_DATA

#Region "FILTER_PANEL_DATA_.vb - Cache Object for FILTER_PANEL_DATA"

#Region "Property"

#Region "In-Memory Cache"

  ''' <summary>
  ''' One entry per filter combo box, each checked against its own data layer cache.
  ''' </summary>
  Public Property ImportStatusID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

  Public Property OwnerClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

#End Region ' In-Memory Cache

#End Region ' Property

#Region "CacheItem Validate Booleans"
  'Use these checks when checking for cache item presence
  'Be convention on syntax, word parsing

  Public Function IsValid(fields As Fields) As Boolean

    'Only check to see if CacheItem exists
    If fields.ImportStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ Then
      ' A combo box not at READ permission skips its check, so its cache entry never affects the
      ' result.
      If ImportStatusID_CACHEITEM Is Nothing Then Return False

      'Always check cache and time
      If Not GALROREN.Common.Helpers.APSV.DataLayer.ImportStatus.CacheExists(ImportStatusID_CACHEITEM.CacheItemID) Or
        ImportStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
        'remove item
        ImportStatusID_CACHEITEM = Nothing
        ' Returns on the first stale entry, leaving the OwnerClientID entry unchecked and
        ' unchanged.
        Return False

      End If
    End If

    'Only check to see if CacheItem exists
    If fields.OwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ Then
      If OwnerClientID_CACHEITEM Is Nothing Then Return False

      'Always check cache and time
      If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(OwnerClientID_CACHEITEM.CacheItemID) Or
        OwnerClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
        'remove item
        OwnerClientID_CACHEITEM = Nothing
        Return False

      End If
    End If

    ' Also True when neither combo box is at READ permission.
    Return True

  End Function


#End Region 'CacheItem Validate Booleans

#End Region ' FILTER_PANEL_DATA_.vb - Cache Object for FILTER_PANEL_DATA

End Module
End Namespace
