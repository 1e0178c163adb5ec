' Holds shared cache handles for the stock location / stock cage list screen and decides whether
' they can still be reused. Grid_DATA keeps one handle for the grid rows. FILTER_PANEL_DATA keeps
' one handle per filter combo box, each paired with its own data-layer cache. VB modules are
' shared, so these handles persist across every form instance and call in the application domain.
' Both IsValid functions accept a handle only if its data-layer cache still exists and it has not
' expired, and they set a failed handle to Nothing. SpawnParameters carries two ISpawnParameters
' flags, both False unless set.
Imports GALROREN.Common

Namespace StockLocation_StockCage.List
    Module Grid_DATA

        ''' <summary>
        ''' Nothing means no grid data is held, and IsValid then returns False at its first check.
        ''' </summary>
        Public Property CacheItem As DAL.Framework.CacheItem = Nothing

        ''' <summary>
        ''' Returns True only when a handle is present, its cache still exists in the
        ''' StockLocation_StockCageList data layer, and its expiry time is later than now.
        ''' </summary>
        Public Function IsValid() As Boolean
            ' check cache item not nothing
            If CacheItem Is Nothing Then
                Return False
            End If

            ' check a cache for this still exists
            If Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheExists(CacheItem.CacheItemID) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
                ' The handle is dropped on failure so that every later call stops at the Nothing
                ' check without querying the data layer. Because of <=, a handle expiring at
                ' 10:00:00 is already stale when Now is exactly 10:00:00.
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If

        End Function

    End Module

    Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Each of these twelve handles pairs with one filter combo box and one data-layer cache,
        ''' for example this one with StockLocationStatus and LocationID_CACHEITEM with Location.
        ''' IsValid checks them in the order declared here.
        ''' </summary>
        Public Property FilterStockLocationStatusID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        Public Property LocationID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        Public Property StockLocationStockLocationID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        Public Property ConsignmentClientID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        Public Property StockCageOwnerClientID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        Public Property StockCageReturnReasonID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        Public Property StockCageServiceContractID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        Public Property StockCageAssetModelID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        Public Property StockCageModelGroupID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        Public Property StockCageAssetStatusID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        Public Property StockCageFailureCategoryID_CACHEITEM As DAL.Framework.CacheItem = Nothing

        ''' <summary>
        ''' Walks the combo boxes in a fixed order and stops at the first failing handle with False.
        ''' Only that handle is cleared, and the ones after it are not examined on that call. The
        ''' fields argument is read only for each combo box's current permission type.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            ' check the cache items object, if VIEW permission denied it will be Nothing (otherwise there will be a cache item returned in all cases from the load function of the form)
            If (fields.FilterStockLocationStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (FilterStockLocationStatusID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                ' Example: if this handle passed but LocationID_CACHEITEM expired a second ago,
                ' the check at the next block clears LocationID_CACHEITEM and returns False. The
                ' ten handles after it keep their values until a later call reaches them.
                If Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocationStatus.CacheExists(FilterStockLocationStatusID_CACHEITEM.CacheItemID) Or (FilterStockLocationStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    ' Cleared so that the next call fails at the Nothing check above without
                    ' another cache lookup.
                    FilterStockLocationStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (LocationID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or (LocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    LocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (fields.StockLocationStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (StockLocationStockLocationID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheExists(StockLocationStockLocationID_CACHEITEM.CacheItemID) Or (StockLocationStockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    StockLocationStockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (ConsignmentClientID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                ' Consignment client and stock cage owner client use different caches,
                ' Client_SimpleList and Client_OwnerList, so each must be checked against its own
                ' cache.
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or (ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (fields.StockCageOwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (StockCageOwnerClientID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(StockCageOwnerClientID_CACHEITEM.CacheItemID) Or (StockCageOwnerClientID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    StockCageOwnerClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (fields.StockCageReturnReasonIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (StockCageReturnReasonID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.ReturnReason.CacheExists(StockCageReturnReasonID_CACHEITEM.CacheItemID) Or (StockCageReturnReasonID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    StockCageReturnReasonID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (AssetTypeID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or (AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (fields.StockCageServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (StockCageServiceContractID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheExists(StockCageServiceContractID_CACHEITEM.CacheItemID) Or (StockCageServiceContractID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    StockCageServiceContractID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (fields.StockCageAssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (StockCageAssetModelID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                ' The asset model handle is checked against AssetModel_InclUnknown, not a plain
                ' asset model cache.
                If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_InclUnknown.CacheExists(StockCageAssetModelID_CACHEITEM.CacheItemID) Or (StockCageAssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    StockCageAssetModelID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (fields.StockCageModelGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (StockCageModelGroupID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup.CacheExists(StockCageModelGroupID_CACHEITEM.CacheItemID) Or (StockCageModelGroupID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    StockCageModelGroupID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (fields.StockCageAssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (StockCageAssetStatusID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.CacheExists(StockCageAssetStatusID_CACHEITEM.CacheItemID) Or (StockCageAssetStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    StockCageAssetStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (fields.StockCageFailureCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW) Then
                If (StockCageFailureCategoryID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                ' The failure category handle is checked against FailureCategory_List. Being the
                ' last block, it is reached only when all eleven earlier VIEW-permitted handles
                ' have passed.
                If Not GALROREN.Common.Helpers.APSV.DataLayer.FailureCategory_List.CacheExists(StockCageFailureCategoryID_CACHEITEM.CacheItemID) Or (StockCageFailureCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    StockCageFailureCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            ' Also reached when no combo box has VIEW permission, so a panel with no visible
            ' filters always counts as valid.
            Return True

        End Function

    End Module

    ''' <summary>
    ''' Lightweight carrier for the list screen's spawn options. Only the two interface flags are
    ''' stored, and nothing else in this document reads or writes them.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Starts False, so a SpawnParameters created without setting this flag reports no spawn
        ''' call value.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Independent of HasSpawnCallValue and also False until set. Any combination of the two
        ''' flags can be stored.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
