' Keeps one module-wide cache handle per filter combo box and checks whether the filter lists they
' point to can still be used. IsValid looks at each filter in a fixed order and skips any whose
' combo box permission is Denied. For every other filter it needs a handle that is set, whose
' cache the matching data-layer list still reports as existing, and whose expiry lies in the
' future. At the first failure it clears that stale handle and returns False, so filters later in
' the order are not checked or cleared in that call.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_MissingFileRefID.List
Module FILTER_PANEL_DATA

#Region "Class Level Declarations"

#Region "Public Properties"

  ''' <summary>
  ''' While the location filter is not Denied, a Nothing value here makes IsValid return False;
  ''' IsValid also resets it to Nothing once its cache is gone or expired.
  ''' </summary>
  Public Property LocationID_CACHEITEM As CacheItem

  Public Property ConsignmentClientID_CACHEITEM As CacheItem

  Public Property AssetStatusID_CACHEITEM As CacheItem

  Public Property OwnerClientID_CACHEITEM As CacheItem

  Public Property AssetTypeID_CACHEITEM As CacheItem

  Public Property AssetModelID_CACHEITEM As CacheItem

  Public Property ManufacturerID_CACHEITEM As CacheItem

#End Region

#End Region

#Region "Functions"

  ''' <summary>
  ''' The fields argument is read only for the combo boxes' permissions. The property handles are
  ''' the state being checked, and they can be changed.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean

    ' A Denied filter is skipped, so its handle can be Nothing without failing validation.
    If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType <> PermissionType.Denied Then
      If (LocationID_CACHEITEM Is Nothing) Then
        Return False
      Else
        ' The comparison is <=, so an expiry equal to the current time counts as expired. For
        ' example, an expiry of 10:00:00 checked at exactly 10:00:00 clears the handle and returns
        ' False.
        If APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) = False OrElse LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ' Clearing the handle makes the next call fail at the Nothing test, without asking the
          ' data layer again.
          LocationID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If

    If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType <> PermissionType.Denied Then
      If (ConsignmentClientID_CACHEITEM Is Nothing) Then
        Return False
      Else
        If APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False OrElse ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ConsignmentClientID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If

    If fields.AssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType <> PermissionType.Denied Then
      If (AssetStatusID_CACHEITEM Is Nothing) Then
        Return False
      Else
        If APSV.DataLayer.AssetStatus.CacheExists(AssetStatusID_CACHEITEM.CacheItemID) = False OrElse AssetStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetStatusID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If

    If fields.OwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType <> PermissionType.Denied Then
      If (OwnerClientID_CACHEITEM Is Nothing) Then
        Return False
      Else
        If APSV.DataLayer.Client_OwnerList.CacheExists(OwnerClientID_CACHEITEM.CacheItemID) = False OrElse OwnerClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          OwnerClientID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If

    If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType <> PermissionType.Denied Then
      If (AssetTypeID_CACHEITEM Is Nothing) Then
        Return False
      Else
        If APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) = False OrElse AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If

    If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType <> PermissionType.Denied Then
      If (AssetModelID_CACHEITEM Is Nothing) Then
        Return False
      Else
        If APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) = False OrElse AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetModelID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If

    If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType <> PermissionType.Denied Then
      If (ManufacturerID_CACHEITEM Is Nothing) Then
        Return False
      Else
        If APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) = False OrElse ManufacturerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ManufacturerID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If

    ' Reached only when every filter that is not Denied has a handle that is set, still cached and
    ' not expired.
    Return True

  End Function

#End Region

End Module
End Namespace
