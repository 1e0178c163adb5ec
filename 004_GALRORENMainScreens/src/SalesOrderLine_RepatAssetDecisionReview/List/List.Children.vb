' Holds shared cache references for the filter combo boxes and the grid of the repat asset
' decision review list, along with a class that carries preset filter values into the list.
' FILTER_PANEL_DATA.IsValid and Grid_DATA.IsValid each check that their cache items still exist in
' the matching data-layer cache and have not reached their expiry time. When a check fails, a
' stale reference is set to Nothing before returning False, so the caller can repopulate it. The
' SpawnParameters setters raise both spawn flags whenever a value is assigned, and the value
' setters never lower them again.
#Region " Namespaces "
Imports GALROREN.Common
#End Region 'Namespaces

#Region " Enums "
#End Region 'Enums

Namespace SalesOrderLine_RepatAssetDecisionReview.List
#Region " Data Population "
''' <summary>
''' Module members are shared, so these cache items are held for the life of the process and seen by
''' every instance of the list screen.
''' </summary>
Module FILTER_PANEL_DATA

#Region " Properties "
  Public Property OwnerClientID_CACHEITEM As DAL.Framework.CacheItem
  Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem
  Public Property CompositeRepatAssetDecisionID_CACHEITEM As DAL.Framework.CacheItem
  Public Property CompositeRepatAssetDecisionByUID_CACHEITEM As DAL.Framework.CacheItem
  Public Property AssetModelID_CACHEITEM As DAL.Framework.CacheItem
  Public Property LocationID_CACHEITEM As DAL.Framework.CacheItem
  Public Property AssetStatusID_CACHEITEM As DAL.Framework.CacheItem
#End Region 'Properties

#Region " IsValid "
  ''' <summary>
  ''' Only combo boxes whose current permission is ReadOnly are checked. Any other combo box is
  ''' skipped whatever its cache item holds. The check stops at the first failure, so stale items
  ''' further down stay set until a later call reaches them. It returns True when no ReadOnly combo
  ''' box fails, including when none is ReadOnly.
  ''' </summary>
  Public Function IsValid(ByVal fields As Fields) As Boolean
    If fields.OwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then

      ' A missing item returns False without touching the field. An item whose cache key is gone,
      ' or whose expiry is not after now, is cleared and then False is returned. Date.Compare
      ' returns 0 on equality, so an expiry of 10:00:00 checked at exactly 10:00:00 counts as
      ' expired. Or does not short-circuit, so CacheExists runs even when the item has already
      ' expired.
      If OwnerClientID_CACHEITEM Is Nothing _
      Then Return False _
      Else If Not Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(OwnerClientID_CACHEITEM.CacheItemID) _
      Or (Date.Compare(OwnerClientID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then OwnerClientID_CACHEITEM = Nothing : Return False
    End If


    If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then

      If AssetTypeID_CACHEITEM Is Nothing _
      Then Return False _
      Else If Not Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) _
      Or (Date.Compare(AssetTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then AssetTypeID_CACHEITEM = Nothing : Return False
    End If


    ' The decision combo box is validated against the RepatAssetDecision cache, not a simple list.
    If fields.CompositeRepatAssetDecisionIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then

      If CompositeRepatAssetDecisionID_CACHEITEM Is Nothing _
      Then Return False _
      Else If Not Helpers.APSV.DataLayer.RepatAssetDecision.CacheExists(CompositeRepatAssetDecisionID_CACHEITEM.CacheItemID) _
      Or (Date.Compare(CompositeRepatAssetDecisionID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then CompositeRepatAssetDecisionID_CACHEITEM = Nothing : Return False
    End If


    ' The decided-by user combo box is validated against the DBUser_SimpleList cache.
    If fields.CompositeRepatAssetDecisionByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then

      If CompositeRepatAssetDecisionByUID_CACHEITEM Is Nothing _
      Then Return False _
      Else If Not Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(CompositeRepatAssetDecisionByUID_CACHEITEM.CacheItemID) _
      Or (Date.Compare(CompositeRepatAssetDecisionByUID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then CompositeRepatAssetDecisionByUID_CACHEITEM = Nothing : Return False
    End If


    If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then

      If AssetModelID_CACHEITEM Is Nothing _
      Then Return False _
      Else If Not Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) _
      Or (Date.Compare(AssetModelID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then AssetModelID_CACHEITEM = Nothing : Return False
    End If


    If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then

      If LocationID_CACHEITEM Is Nothing _
      Then Return False _
      Else If Not Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) _
      Or (Date.Compare(LocationID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then LocationID_CACHEITEM = Nothing : Return False
    End If


    If fields.AssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then

      If AssetStatusID_CACHEITEM Is Nothing _
      Then Return False _
      Else If Not Helpers.APSV.DataLayer.AssetStatus.CacheExists(AssetStatusID_CACHEITEM.CacheItemID) _
      Or (Date.Compare(AssetStatusID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then AssetStatusID_CACHEITEM = Nothing : Return False
    End If


    Return True
  End Function
#End Region 'IsValid

End Module
#End Region 'Data Population

#Region " Interfaces "

#Region " Spawning "
''' <summary>
''' Filter values passed in when the list is opened from elsewhere. HasSpawnCallValue and
''' HasVisibleFilterSpawnCallValue report whether any preset value was supplied.
''' </summary>
Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
  ''' <summary>
  ''' Starts False and stays False until a setter receives a value or the property is assigned
  ''' directly.
  ''' </summary>
  Private _HasSpawnCallValue As Boolean = False
  Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Get
      Return _HasSpawnCallValue
    End Get
    Set(ByVal value As Boolean)
      _HasSpawnCallValue = value
    End Set
  End Property

  Private _HasVisibleFilterSpawnCallValue As Boolean = False
  Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    Get
      Return _HasVisibleFilterSpawnCallValue
    End Get
    Set(ByVal value As Boolean)
      _HasVisibleFilterSpawnCallValue = value
    End Set
  End Property

  Private _AssetModelID As Integer? = Nothing
  Public Property AssetModelID As Integer?
    Get
      Return _AssetModelID
    End Get
    Set(ByVal value As Integer?)
      _AssetModelID = value
      ' Assigning Nothing stores Nothing but leaves both flags as they were. A cleared value can
      ' therefore still leave the flags True.
      If value.HasValue Then HasSpawnCallValue = True
      If value.HasValue Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

  Private _AssetTypeID As Integer? = Nothing
  Public Property AssetTypeID As Integer?
    Get
      Return _AssetTypeID
    End Get
    Set(ByVal value As Integer?)
      _AssetTypeID = value
      If value.HasValue Then HasSpawnCallValue = True
      If value.HasValue Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

  Private _CompositeRepatAssetDecisionByUID As Integer? = Nothing
  Public Property CompositeRepatAssetDecisionByUID As Integer?
    Get
      Return _CompositeRepatAssetDecisionByUID
    End Get
    Set(ByVal value As Integer?)
      _CompositeRepatAssetDecisionByUID = value
      If value.HasValue Then HasSpawnCallValue = True
      If value.HasValue Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

  ''' <summary>
  ''' Same flag rule as the integer filters: any non-null date raises both flags.
  ''' </summary>
  Private _CompositeRepatAssetDecisionDate As Date? = Nothing
  Public Property CompositeRepatAssetDecisionDate As Date?
    Get
      Return _CompositeRepatAssetDecisionDate
    End Get
    Set(ByVal value As Date?)
      _CompositeRepatAssetDecisionDate = value
      If value.HasValue Then HasSpawnCallValue = True
      If value.HasValue Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

  Private _CompositeRepatAssetDecisionID As Integer? = Nothing
  Public Property CompositeRepatAssetDecisionID As Integer?
    Get
      Return _CompositeRepatAssetDecisionID
    End Get
    Set(ByVal value As Integer?)
      _CompositeRepatAssetDecisionID = value
      If value.HasValue Then HasSpawnCallValue = True
      If value.HasValue Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

  ''' <summary>
  ''' This field defaults to False rather than Nothing. The setter raises the flags only when True
  ''' is assigned. Comparing Nothing to True gives Nothing, which If treats as not true, so
  ''' assigning False or Nothing leaves the flags unchanged.
  ''' </summary>
  Private _IsCompositeLastRepatAssetDecision As Boolean? = False
  Public Property IsCompositeLastRepatAssetDecision As Boolean?
    Get
      Return _IsCompositeLastRepatAssetDecision
    End Get
    Set(ByVal value As Boolean?)
      _IsCompositeLastRepatAssetDecision = value
      If value = True Then HasSpawnCallValue = True
      If value = True Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

  Private _OwnerClientID As Integer? = Nothing
  Public Property OwnerClientID As Integer?
    Get
      Return _OwnerClientID
    End Get
    Set(ByVal value As Integer?)
      _OwnerClientID = value
      If value.HasValue Then HasSpawnCallValue = True
      If value.HasValue Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

End Class
#End Region 'Spawning

#End Region 'Interfaces

#Region " Caching "
#Region " Grid Data Population "
''' <summary>
''' Keeps the single cache item that backs the grid rows, separate from the filter-panel items.
''' </summary>
Module Grid_DATA
  Public Property CacheItem As DAL.Framework.CacheItem
  Public Function IsValid() As Boolean
    ' With no cached item, the method returns False and there is nothing to clear.
    If CacheItem Is Nothing Then Return False
    ' An item that has left the SalesOrderLine_RepatAssetDecisionReviewList cache, or whose expiry
    ' is at or before now, is dropped so that the next call sees Nothing.
    If Not Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheExists(CacheItem.CacheItemID) _
    Or (Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0) Then CacheItem = Nothing : Return False

    Return True
  End Function
End Module
#End Region 'Grid Data Population
#End Region 'Caching

End Namespace
