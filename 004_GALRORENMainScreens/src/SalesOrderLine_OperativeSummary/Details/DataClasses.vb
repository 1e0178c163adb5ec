' Keeps process-wide cache handles for the screen's total grid, subtotal grid and filter-panel
' lookups, plus the screen's spawn parameter flags. Each handle is a shared CacheItem property
' that an IsValid function checks by asking the data layer whether the cache entry still exists
' and by comparing its expiry with the current time. IsValid clears a stale handle to Nothing, so
' a caller that gets False must rebuild and reassign the handle before relying on it. Because
' modules are shared, every caller in the process sees the same handles.
Namespace SalesOrderLine_OperativeSummary.Details


  ''' <summary>
  ''' This class provides the caching structure for SalesOrderLine_OperativeSummaryTotalGrid DATA fields
  ''' </summary>
  Friend Module SalesOrderLine_OperativeSummaryTotalGrid_DATA

    ''' <summary>
    ''' Nothing means no cached total list is known yet; IsValid also resets it to Nothing once the
    ''' entry is gone or expired.
    ''' </summary>
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False
      ' Or is used rather than OrElse, so CacheExists is always called and the expiry is read even
      ' when the other side is already true. An entry counts as expired at the exact moment
      ' ExpiryDateTime equals Now; for example, an expiry of 10:00:00 checked at 10:00:00 returns
      ' False.
      If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        ' Clearing the handle makes the next call return False at the Nothing check without
        ' querying the data layer again.
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If

    End Function

  End Module

  ''' <summary>
  ''' This class provides the caching structure for SalesOrderLine_OperativeSummarySubTotalGrid DATA fields
  ''' </summary>
  Friend Module SalesOrderLine_OperativeSummarySubTotalGrid_DATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Uses the same rule as the total grid check but against the subtotal list cache, and the two
    ''' handles expire independently, so one grid can be valid while the other needs reloading.
    ''' </summary>
    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False
      If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If

    End Function

  End Module

  ''' <summary>
  ''' This class provides the caching structure for FILTER PANEL DATA fields
  ''' </summary>
  Friend Module FILTER_PANEL_DATA

    Public Property UserRoleID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ProcessedByUID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ConsignmentClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property AssetTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property AssetModelID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ServiceContractID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns True only if every combo box whose current permission type is Read has a live cache
    ''' handle. Combo boxes with any other permission type are skipped, so their handles may be
    ''' Nothing or stale and the result can still be True. Checks run in order and stop at the first
    ''' failure, so if UserRoleID fails, the later handles are neither examined nor cleared on this
    ''' call.
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean

      If fields.UserRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
        If UserRoleID_CACHEITEM Is Nothing Then Return False
        If Not GALROREN.Common.Helpers.APSV.DataLayer.DBUserRole.CacheExists(UserRoleID_CACHEITEM.CacheItemID) Or UserRoleID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          UserRoleID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If fields.ProcessedByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
        If ProcessedByUID_CACHEITEM Is Nothing Then Return False
        If Not GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(ProcessedByUID_CACHEITEM.CacheItemID) Or ProcessedByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          ProcessedByUID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
        If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
        If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          ConsignmentClientID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
        If AssetTypeID_CACHEITEM Is Nothing Then Return False
        If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          AssetTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
        If AssetModelID_CACHEITEM Is Nothing Then Return False
        If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          AssetModelID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If fields.ServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
        If ServiceContractID_CACHEITEM Is Nothing Then Return False
        If Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) Or ServiceContractID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          ServiceContractID_CACHEITEM = Nothing
          Return False
        End If
      End If
      ' Also reached when no combo box has Read permission, since then nothing is checked.
      Return True

    End Function

  End Module

  ''' <summary>
  ''' Screen Specific Spawn Parameters
  ''' </summary>
  Public Class SpawnParameters
      Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Both flags start as False, so a new instance reports no spawn values until a caller sets
    ''' them.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  End Class


End Namespace
