' Keeps, in module-level shared state, the cache items behind ten filter combo boxes of the client
' invoice line list, and decides whether they can still be used. IsValid walks the filters in a
' fixed order. For each combo whose permission type is Normal, it requires a held cache item whose
' cache still exists in the matching data layer list and whose expiry is still ahead. When a
' filter fails, its cache item is cleared and the walk ends with False, so a caller gets True only
' when every checked item passes.
Namespace ClientInvoiceLine.List

Friend Module FILTER_PANEL_DATA

  ''' <summary>
  ''' Cache item for the client filter, assigned from outside and cleared by IsValid once its cache
  ''' is gone or expired. Because it is module state, there is one value shared by every user of
  ''' this module.
  ''' </summary>
  Public Property ClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
  Public Property InvoiceLineTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
  ''' <summary>
  ''' Checked against the same client simple list cache as ClientID_CACHEITEM, but it is a separate
  ''' item with its own ID and expiry.
  ''' </summary>
  Public Property HazardousBatteryConsignmentClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
  Public Property AssetTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
  Public Property AssetModelID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
  Public Property SmartMeterGroupID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
  Public Property HazardGroupID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
  Public Property ClientPriceID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
  Public Property ServiceContractID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
  Public Property ClientInvoiceGroupID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

  ''' <summary>
  ''' Checks the current state of FilterPanel data and returns TRUE/FALSE.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean

    'validate ClientID filter
    If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      ' A missing item fails the check without touching any other filter. Filters whose permission
      ' type is not Normal never reach this test, so their items may stay Nothing without
      ' affecting the result.
      If ClientID_CACHEITEM Is Nothing Then Return False
      ' VB's Or evaluates both sides, which is fine here because the Nothing case has already
      ' returned. The <= makes an item that expires exactly now count as stale: an ExpiryDateTime
      ' of 10:00:00 checked at 10:00:00 fails.
      If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) _
      Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ' Clearing the stale reference makes the next call fail at the Nothing test above until a
        ' fresh item is assigned.
        ClientID_CACHEITEM = Nothing
        ' Returning here leaves the filters further down unchecked, so their stale items are not
        ' cleared on this call.
        Return False
      End If
    End If

    'validate InvoiceLineTypeID filter
    If fields.InvoiceLineTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      If InvoiceLineTypeID_CACHEITEM Is Nothing Then Return False
      If Not GALROREN.Common.Helpers.APSV.DataLayer.InvoiceLineType_SimpleList.CacheExists(InvoiceLineTypeID_CACHEITEM.CacheItemID) _
      Or InvoiceLineTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        InvoiceLineTypeID_CACHEITEM = Nothing
        Return False
      End If
    End If

    'validate HazardousBatteryConsignmentClientID filter
    If fields.HazardousBatteryConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      If HazardousBatteryConsignmentClientID_CACHEITEM Is Nothing Then Return False
      If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(HazardousBatteryConsignmentClientID_CACHEITEM.CacheItemID) _
      Or HazardousBatteryConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        HazardousBatteryConsignmentClientID_CACHEITEM = Nothing
        Return False
      End If
    End If

    'validate AssetTypeID filter
    If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      If AssetTypeID_CACHEITEM Is Nothing Then Return False
      If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) _
      Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        AssetTypeID_CACHEITEM = Nothing
        Return False
      End If
    End If

    'validate AssetModelID filter
    If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      If AssetModelID_CACHEITEM Is Nothing Then Return False
      If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) _
      Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        AssetModelID_CACHEITEM = Nothing
        Return False
      End If
    End If

    'validate SmartMeterGroupID filter
    If fields.SmartMeterGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      If SmartMeterGroupID_CACHEITEM Is Nothing Then Return False
      ' SmartMeterGroup, HazardGroup and ClientInvoiceGroup are checked through their data layer
      ' class directly rather than a _SimpleList class; the test is otherwise the same.
      If Not GALROREN.Common.Helpers.APSV.DataLayer.SmartMeterGroup.CacheExists(SmartMeterGroupID_CACHEITEM.CacheItemID) _
      Or SmartMeterGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        SmartMeterGroupID_CACHEITEM = Nothing
        Return False
      End If
    End If

    'validate HazardGroupID filter
    If fields.HazardGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      If HazardGroupID_CACHEITEM Is Nothing Then Return False
      If Not GALROREN.Common.Helpers.APSV.DataLayer.HazardGroup.CacheExists(HazardGroupID_CACHEITEM.CacheItemID) _
      Or HazardGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        HazardGroupID_CACHEITEM = Nothing
        Return False
      End If
    End If

    'validate ClientPriceID filter
    If fields.ClientPriceIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      If ClientPriceID_CACHEITEM Is Nothing Then Return False
      If Not GALROREN.Common.Helpers.APSV.DataLayer.ClientPrice_SimpleList.CacheExists(ClientPriceID_CACHEITEM.CacheItemID) _
      Or ClientPriceID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ClientPriceID_CACHEITEM = Nothing
        Return False
      End If
    End If

    'validate ServiceContractID filter
    If fields.ServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      If ServiceContractID_CACHEITEM Is Nothing Then Return False
      If Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) _
      Or ServiceContractID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ServiceContractID_CACHEITEM = Nothing
        Return False
      End If
    End If

    'validate ClientInvoiceGroupID filter
    If fields.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
      If ClientInvoiceGroupID_CACHEITEM Is Nothing Then Return False
      If Not GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheExists(ClientInvoiceGroupID_CACHEITEM.CacheItemID) _
      Or ClientInvoiceGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ClientInvoiceGroupID_CACHEITEM = Nothing
        Return False
      End If
    End If

    ' Reached only when every Normal-permission filter has a live, unexpired cache item. If no
    ' filter has Normal permission, the result is True without any cache being consulted.
    Return True

  End Function

End Module

End Namespace
