' Keeps, in module-wide properties shared by every caller, the cached lookup lists behind the
' filter combo boxes of the client invoice line summary list, and decides whether they can still
' be used. IsValid walks the filter combo boxes in a fixed order. For each one the current user
' can read and write, the matching cache item must be set, still present in its data-layer cache,
' and not yet past its expiry time. The first entry that fails is set to Nothing and IsValid
' returns False at once, so entries after it are not checked on that call. Filters whose
' permission is anything other than ReadWrite are skipped entirely, so their cache items may be
' Nothing without making the panel invalid.
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls.Base


Namespace ClientInvoiceLine_Summary.List
  Module FILTER_PANEL_DATA
    ''' <summary>
    ''' Every item starts as Nothing, which IsValid treats as invalid for any ReadWrite filter until
    ''' a caller assigns a real item.
    ''' </summary>
    Public Property ClientID_CACHEITEM As CacheItem = Nothing
    Public Property InvoiceLineTypeID_CACHEITEM As CacheItem = Nothing
    Public Property HazardousBatteryConsignmentClientID_CACHEITEM As CacheItem = Nothing
    Public Property AssetTypeID_CACHEITEM As CacheItem = Nothing
    Public Property AssetModelID_CACHEITEM As CacheItem = Nothing
    Public Property SmartMeterGroupID_CACHEITEM As CacheItem = Nothing
    Public Property HazardGroupID_CACHEITEM As CacheItem = Nothing
    Public Property ClientPriceID_CACHEITEM As CacheItem = Nothing

    ''' <summary>
    ''' The checks run in a fixed order, and the first failure ends the call, so a True result means
    ''' every ReadWrite filter passed on this call.
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean

      '''''''''''''''''''''
      ' PERMISSIONS CHECK -START
      '''''''''''''''''''''
      If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
        If ClientID_CACHEITEM Is Nothing Then Return False
        ' Or evaluates both sides, and the expiry test uses <=, so an item whose ExpiryDateTime is
        ' 10:00:00 already fails when checked at exactly 10:00:00.
        If Not APSV.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or _
                            ClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          ' Clearing the property makes every later call stop at the Nothing test above until a
          ' fresh item is assigned.
          ClientID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.InvoiceLineTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
        If InvoiceLineTypeID_CACHEITEM Is Nothing Then Return False
        If Not APSV.DataLayer.InvoiceLineType_SimpleList.CacheExists(InvoiceLineTypeID_CACHEITEM.CacheItemID) Or _
                            InvoiceLineTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          InvoiceLineTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.HazardousBatteryConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
        If HazardousBatteryConsignmentClientID_CACHEITEM Is Nothing Then Return False
        ' This filter is checked against the same Client_SimpleList cache as ClientID, but through
        ' its own cache item, so either one can expire without affecting the other.
        If Not APSV.DataLayer.Client_SimpleList.CacheExists(HazardousBatteryConsignmentClientID_CACHEITEM.CacheItemID) Or _
                            HazardousBatteryConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          HazardousBatteryConsignmentClientID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
        If AssetTypeID_CACHEITEM Is Nothing Then Return False
        If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or _
                            AssetTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          AssetTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
        If AssetModelID_CACHEITEM Is Nothing Then Return False
        If Not APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or _
                            AssetModelID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          AssetModelID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.SmartMeterGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
        If SmartMeterGroupID_CACHEITEM Is Nothing Then Return False
        ' This filter and the hazard group filter are checked through SmartMeterGroup and
        ' HazardGroup rather than a _SimpleList member.
        If Not APSV.DataLayer.SmartMeterGroup.CacheExists(SmartMeterGroupID_CACHEITEM.CacheItemID) Or _
                            SmartMeterGroupID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          SmartMeterGroupID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.HazardGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
        If HazardGroupID_CACHEITEM Is Nothing Then Return False
        If Not APSV.DataLayer.HazardGroup.CacheExists(HazardGroupID_CACHEITEM.CacheItemID) Or _
                            HazardGroupID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          HazardGroupID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.ClientPriceIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
        If ClientPriceID_CACHEITEM Is Nothing Then Return False
        If Not APSV.DataLayer.ClientPrice_SimpleList.CacheExists(ClientPriceID_CACHEITEM.CacheItemID) Or _
                            ClientPriceID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          ClientPriceID_CACHEITEM = Nothing
          Return False
        End If
      End If
      '''''''''''''''''''''
      ' PERMISSIONS CHECK -END
      '''''''''''''''''''''

      Return True
    End Function
  End Module
End Namespace
