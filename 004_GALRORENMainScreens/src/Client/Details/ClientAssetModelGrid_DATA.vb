' Keeps, for each grid or filter tab, the cache entries its lookup data was loaded from, and
' decides whether that data can still be reused. Each module stores its entries in module-level
' properties, so they are shared across the whole process and persist between calls. Callers set
' them after loading and later call IsValid before reusing the data. A grid module requires its
' main entry and checks any optional lookup entries, while a filter module checks lookup entries
' only for combo boxes the user may edit. A stale entry is cleared as soon as it is found, so the
' caller must reload and store it again.
Imports GALROREN.Common

Namespace Client.Details

  ''' <summary>
  ''' Entries for the client asset model grid: CacheItem is required, and the asset type and asset
  ''' model entries are optional lookups. Several modules in this namespace declare members with the
  ''' same names, so outside code must qualify them with the module name.
  ''' </summary>
  Module ClientAssetModelGrid_DATA

    Public Property CacheItem As DAL.Framework.CacheItem
    Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem
    Public Property AssetModelID_CACHEITEM As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      'Checks whether or not the CACHEITEM still exists
      If CacheItem Is Nothing Then Return False

      ' An entry is stale when its ID is no longer known to the data-layer cache or its expiry has
      ' been reached. Reaching expiry exactly counts, e.g. an ExpiryDateTime of 10:00:00 checked
      ' at 10:00:00 fails. OrElse skips reading the expiry once the lookup has already failed.
      If (Not Helpers.APSV.DataLayer.ClientAssetModel.CacheExists(CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        ' Clearing the stale entry makes every later call return False at the Nothing check,
        ' without asking the data layer again, until the caller stores a fresh entry.
        CacheItem = Nothing
        Return False
      End If

      ' A lookup entry left as Nothing is treated as not in use and passes; only an entry that is
      ' set must still be live.
      If AssetTypeID_CACHEITEM IsNot Nothing Then
        If (Not Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID)) OrElse AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetTypeID_CACHEITEM = Nothing
          ' Checks stop at the first stale entry, so entries after it are neither checked nor
          ' cleared on this call; e.g. a stale asset type leaves an expired asset model entry in
          ' place until a later call reaches it.
          Return False
        End If
      End If

      If AssetModelID_CACHEITEM IsNot Nothing Then
        If (Not Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID)) OrElse AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetModelID_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True
    End Function
  End Module

  ''' <summary>
  ''' Same pattern for the client badge label grid, with the client owner list as the only optional
  ''' lookup.
  ''' </summary>
  Module ClientBadgeLabelGrid_DATA

    Public Property CacheItem As DAL.Framework.CacheItem
    Public Property BadgeLabelClientID_CACHEITEM As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      'Checks whether or not the CACHEITEM still exists
      If CacheItem Is Nothing Then Return False

      If (Not Helpers.APSV.DataLayer.ClientBadgeLabel.CacheExists(CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      If BadgeLabelClientID_CACHEITEM IsNot Nothing Then
        ' The lookup entry is checked against the owner list cache, not the badge label cache used
        ' for the main entry.
        If (Not Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(BadgeLabelClientID_CACHEITEM.CacheItemID)) OrElse BadgeLabelClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          BadgeLabelClientID_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True
    End Function
  End Module

  ''' <summary>
  ''' A single required entry and no lookups, so validity depends only on the asset type list cache
  ''' and the expiry.
  ''' </summary>
  Module ClientAssetTypeGrid_DATA

    Public Property CacheItem As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      'Checks whether or not the CACHEITEM still exists
      If CacheItem Is Nothing Then Return False

      If (Not Helpers.APSV.DataLayer.ClientAssetType_List.CacheExists(CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function
  End Module

  ''' <summary>
  ''' The foreign and repatriation model group modules below follow the same required-plus-optional
  ''' pattern; the item variants add model group and asset model lookups, checked in type, group,
  ''' model order.
  ''' </summary>
  Module ModelGroup_ForeignAssetGrid_DATA

    Public Property CacheItem As DAL.Framework.CacheItem
    Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      'Checks whether or not the CACHEITEM still exists
      If CacheItem Is Nothing Then Return False

      If (Not Helpers.APSV.DataLayer.ModelGroup.CacheExists(CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      If AssetTypeID_CACHEITEM IsNot Nothing Then
        If (Not Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID)) OrElse AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True
    End Function
  End Module

  Module ModelGroupItem_ForeignAssetGrid_DATA

    Public Property CacheItem As DAL.Framework.CacheItem
    Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem
    Public Property ModelGroupID_CACHEITEM As DAL.Framework.CacheItem
    Public Property AssetModelID_CACHEITEM As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      'Checks whether or not the CACHEITEM still exists
      If CacheItem Is Nothing Then Return False

      If (Not Helpers.APSV.DataLayer.ModelGroupItem.CacheExists(CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      If AssetTypeID_CACHEITEM IsNot Nothing Then
        If (Not Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID)) OrElse AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If ModelGroupID_CACHEITEM IsNot Nothing Then
        ' Here the model group cache serves as a lookup for an item grid, whereas in the group
        ' grids it holds the main entry.
        If (Not Helpers.APSV.DataLayer.ModelGroup.CacheExists(ModelGroupID_CACHEITEM.CacheItemID)) OrElse ModelGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ModelGroupID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If AssetModelID_CACHEITEM IsNot Nothing Then
        If (Not Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID)) OrElse AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetModelID_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True
    End Function
  End Module

  Module ModelGroup_RepatAssetGrid_DATA

    Public Property CacheItem As DAL.Framework.CacheItem
    Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      'Checks whether or not the CACHEITEM still exists
      If CacheItem Is Nothing Then Return False

      If (Not Helpers.APSV.DataLayer.ModelGroup.CacheExists(CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      If AssetTypeID_CACHEITEM IsNot Nothing Then
        If (Not Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID)) OrElse AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True
    End Function
  End Module

  Module ModelGroupItem_RepatAssetGrid_DATA

    Public Property CacheItem As DAL.Framework.CacheItem
    Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem
    Public Property ModelGroupID_CACHEITEM As DAL.Framework.CacheItem
    Public Property AssetModelID_CACHEITEM As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      'Checks whether or not the CACHEITEM still exists
      If CacheItem Is Nothing Then Return False

      If (Not Helpers.APSV.DataLayer.ModelGroupItem.CacheExists(CacheItem.CacheItemID)) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      If AssetTypeID_CACHEITEM IsNot Nothing Then
        If (Not Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID)) OrElse AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If ModelGroupID_CACHEITEM IsNot Nothing Then
        If (Not Helpers.APSV.DataLayer.ModelGroup.CacheExists(ModelGroupID_CACHEITEM.CacheItemID)) OrElse ModelGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ModelGroupID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If AssetModelID_CACHEITEM IsNot Nothing Then
        If (Not Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID)) OrElse AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetModelID_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True

    End Function
  End Module

  ''' <summary>
  ''' This filter has no cached lookups to check, so it always reports valid and never reads the
  ''' fields argument.
  ''' </summary>
  Module TAB_CLIENTINVOICELINETYPE_FILTER_DATA

    Public Function IsValid(fields As Fields) As Boolean
      Return True
    End Function

  End Module

  Module TAB_CLIENTINVOICEGROUP_FILTER_DATA

    Public Function IsValid(fields As Fields) As Boolean
      Return True
    End Function

  End Module

  Module TAB_MODELGROUP_FOREIGNASSET_FILTER_DATA

    Public Function IsValid(fields As Fields) As Boolean
      Return True
    End Function

  End Module

  ''' <summary>
  ''' Filter entries for the foreign asset model group item tab; unlike in the grid modules, an
  ''' entry here is required whenever its combo box is editable.
  ''' </summary>
  Module TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA

    Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem
    Public Property ModelGroupID_CACHEITEM As DAL.Framework.CacheItem

    Public Function IsValid(fields As Fields) As Boolean
      ' Only a ReadWrite combo box needs live data; for any other permission type the entry is not
      ' examined at all, even if it is stale or Nothing.
      If fields.ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
        ' An editable combo box with no stored entry fails at once, rather than being skipped as
        ' an optional grid lookup would be.
        If AssetTypeID_CACHEITEM Is Nothing Then Return False

        If (Not Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID)) OrElse AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If

      ' The model group check runs only after the asset type check has passed or been skipped.
      If fields.ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
        If ModelGroupID_CACHEITEM Is Nothing Then Return False

        If (Not Helpers.APSV.DataLayer.ModelGroup.CacheExists(ModelGroupID_CACHEITEM.CacheItemID)) OrElse ModelGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ModelGroupID_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True
    End Function
  End Module

  ''' <summary>
  ''' Always valid, like the other filter modules without lookups.
  ''' </summary>
  Module TAB_MODELGROUP_REPATASSET_FILTER_DATA

    Public Function IsValid(fields As Fields) As Boolean
      Return True
    End Function

  End Module

  ''' <summary>
  ''' Repatriation counterpart of the foreign asset item filter, with the same rule that each entry
  ''' is required while its combo box is editable.
  ''' </summary>
  Module TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA

    Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem
    Public Property ModelGroupID_CACHEITEM As DAL.Framework.CacheItem

    Public Function IsValid(fields As Fields) As Boolean
      If fields.ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
        If AssetTypeID_CACHEITEM Is Nothing Then Return False

        If (Not Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID)) OrElse AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AssetTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
        If ModelGroupID_CACHEITEM Is Nothing Then Return False

        If (Not Helpers.APSV.DataLayer.ModelGroup.CacheExists(ModelGroupID_CACHEITEM.CacheItemID)) OrElse ModelGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ModelGroupID_CACHEITEM = Nothing
          Return False
        End If
      End If

      ' Reached only when each ReadWrite combo box has a live entry.
      Return True

    End Function
  End Module

End Namespace
