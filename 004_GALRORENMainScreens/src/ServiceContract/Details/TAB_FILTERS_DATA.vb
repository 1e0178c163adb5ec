' Checks, tab by tab, whether the details screen's filters have what they need before use. The
' model group and service contract item tabs accept any state. The model group item and service
' item tabs require a live cached lookup for their filter combo box, but only when that combo
' box's permission is Normal.
Imports GALROREN.Common.Helpers

Namespace ServiceContract.Details
Friend Module TAB_MODELGROUP_FILTER_DATA

  ''' <summary>
  ''' Takes no cached lookup into account and returns True for any Fields.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean
    Return True
  End Function

End Module

Friend Module TAB_MODELGROUPITEM_FILTER_DATA
  Private _ModelGroupID_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property ModelGroupID_CACHEITEM As Common.DAL.Framework.CacheItem
    Get
      Return _ModelGroupID_CACHEITEM
    End Get
    Set
      _ModelGroupID_CACHEITEM = Value
    End Set
  End Property

  Public Function IsValid(fields As Fields) As Boolean
    ' Under any permission type other than Normal the cache check is skipped and True is returned,
    ' even with nothing cached.
    If fields.ModelGroupItem_ModelGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      If ModelGroupID_CACHEITEM Is Nothing Then Return False
      ' An entry the data layer no longer reports, or one whose expiry is at or before now, is
      ' cleared so the next call fails at the null check.
      If Not APSV.DataLayer.ModelGroup.CacheExists(ModelGroupID_CACHEITEM.CacheItemID) Or ModelGroupID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
        ModelGroupID_CACHEITEM = Nothing
        Return False
      End If
    End If


    Return True
  End Function

End Module

Friend Module TAB_SERVICEITEM_FILTER_DATA
  Private _ServiceItemTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property ServiceItemTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
    Get
      Return _ServiceItemTypeID_CACHEITEM
    End Get
    Set
      _ServiceItemTypeID_CACHEITEM = Value
    End Set
  End Property

  Public Function IsValid(fields As Fields) As Boolean
    ' Same rule as the model group item tab, keyed to the service item type combo box and its own
    ' cached entry.
    If fields.ServiceItem_ServiceItemTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      If ServiceItemTypeID_CACHEITEM Is Nothing Then Return False
      If Not APSV.DataLayer.ServiceItemType.CacheExists(ServiceItemTypeID_CACHEITEM.CacheItemID) Or ServiceItemTypeID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
        ServiceItemTypeID_CACHEITEM = Nothing
        Return False
      End If
    End If


    Return True
  End Function

End Module

Friend Module TAB_SERVICECONTRACTITEM_FILTER_DATA

  ''' <summary>
  ''' Like the model group tab, this filter is always reported valid.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean
    Return True
  End Function

End Module
End Namespace
