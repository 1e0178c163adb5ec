' Decides whether the filter panel's cached lookup lists can still be reused, with one cache item
' for each filter combo box. The items live in module-level properties, so every caller in the
' application shares them and they persist between calls. IsValid checks the filters in a fixed
' order and stops at the first one that is missing, no longer present in its data-layer cache, or
' expired. A stale item is set to Nothing before False is returned. Nothing in this module refills
' the properties, so they must be assigned elsewhere before IsValid can return True again.
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Enums

Namespace Asset_MissingStockLocationID.List

    Friend Module [FILTER_PANEL_DATA]

        ''' <summary>
        ''' Each property holds the cache item last loaded for one filter combo box; Nothing means
        ''' it was never loaded or was discarded by IsValid.
        ''' </summary>
        Property [LastProcessedByUID_CACHEITEM] As GALROREN.Common.DAL.Framework.CacheItem
        Property [LocationID_CACHEITEM] As GALROREN.Common.DAL.Framework.CacheItem
        Property [AssetTypeID_CACHEITEM] As GALROREN.Common.DAL.Framework.CacheItem
        Property [AssetModelID_CACHEITEM] As GALROREN.Common.DAL.Framework.CacheItem
        Property [ConsignmentClientID_CACHEITEM] As GALROREN.Common.DAL.Framework.CacheItem
        Property [OwnerClientID_CACHEITEM] As GALROREN.Common.DAL.Framework.CacheItem
        Property [ServiceContractID_CACHEITEM] As GALROREN.Common.DAL.Framework.CacheItem
        Property [WorkflowTypeID_CACHEITEM] As GALROREN.Common.DAL.Framework.CacheItem
        Property [ModelGroupID_CACHEITEM] As GALROREN.Common.DAL.Framework.CacheItem
        Property [FilterAssetStatusID_CACHEITEM] As GALROREN.Common.DAL.Framework.CacheItem
        Property [ReturnReasonID_CACHEITEM] As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when every filter whose combo box has exactly Read permission has a
        ''' live cache item. Filters with any other permission type are skipped, so their properties
        ''' may be Nothing without affecting the result. Because it returns at the first failure,
        ''' items for filters later in the order are neither inspected nor cleared in that call.
        ''' </summary>
        Public Function [IsValid](fields As Fields) As Boolean

            If fields.[LastProcessedByUIDFilterComboBox].ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                ' A never-loaded item fails straight away, with nothing to clear.
                If LastProcessedByUID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' The item is stale if the data layer no longer holds its ID or its expiry has
                ' been reached. Because the test is <=, an item expiring at 10:00:00 is already
                ' stale when checked at 10:00:00. VB's Or evaluates both sides, so CacheExists is
                ' still queried when the item has already expired.
                If (Not GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(LastProcessedByUID_CACHEITEM.CacheItemID)) _
                        Or (LastProcessedByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    ' Clearing the property makes the next IsValid call fail at the Nothing check
                    ' until a fresh item is assigned.
                    LastProcessedByUID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.[LocationIDFilterComboBox].ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If LocationID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If (Not GALROREN.Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID)) _
                        Or (LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    LocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.[AssetTypeIDFilterComboBox].ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If AssetTypeID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If (Not GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID)) _
                        Or (AssetTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.[AssetModelIDFilterComboBox].ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If AssetModelID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If (Not GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID)) _
                        Or (AssetModelID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    AssetModelID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.[ConsignmentClientIDFilterComboBox].ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If ConsignmentClientID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' Consignment and owner clients are checked against two different client caches,
                ' so each property must come from its own list.
                If (Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID)) _
                        Or (ConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.[OwnerClientIDFilterComboBox].ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If OwnerClientID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If (Not GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(OwnerClientID_CACHEITEM.CacheItemID)) _
                        Or (OwnerClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    OwnerClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.[ServiceContractIDFilterComboBox].ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If ServiceContractID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If (Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID)) _
                        Or (ServiceContractID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    ServiceContractID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.[WorkflowTypeIDFilterComboBox].ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If WorkflowTypeID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If (Not GALROREN.Common.Helpers.APSV.DataLayer.WorkflowType.CacheExists(WorkflowTypeID_CACHEITEM.CacheItemID)) _
                        Or (WorkflowTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    WorkflowTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.[ModelGroupIDFilterComboBox].ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If ModelGroupID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If (Not GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.CacheExists(ModelGroupID_CACHEITEM.CacheItemID)) _
                        Or (ModelGroupID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    ModelGroupID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.[FilterAssetStatusIDFilterComboBox].ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If FilterAssetStatusID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If (Not GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.CacheExists(FilterAssetStatusID_CACHEITEM.CacheItemID)) _
                        Or (FilterAssetStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    FilterAssetStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' This is the last filter checked, so it is reached only when all ten earlier filters
            ' passed or were skipped.
            If fields.[ReturnReasonIDFilterComboBox].ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If ReturnReasonID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If (Not GALROREN.Common.Helpers.APSV.DataLayer.ReturnReason.CacheExists(ReturnReasonID_CACHEITEM.CacheItemID)) _
                        Or (ReturnReasonID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    ReturnReasonID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when every Read-permission filter passed. If no filter has Read
            ' permission, the result is True even when every property is Nothing.
            Return True

        End Function

    End Module

End Namespace
