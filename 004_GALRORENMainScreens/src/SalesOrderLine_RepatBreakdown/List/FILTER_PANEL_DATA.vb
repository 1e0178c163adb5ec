' Keeps the cache handles behind seven filter combo boxes and decides whether the cached lookup
' data can still be used. Each CacheItem property holds one combo's handle, and IsValid checks the
' handles of combos whose permission is Visible. A handle passes only if it is set, the data layer
' still reports its cache ID, and it has not expired. A stale handle is reset to Nothing, so later
' checks fail at once. Module members are shared, so all callers see and change the same handles.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_RepatBreakdown.List
    Module FILTER_PANEL_DATA

#Region " Public Properties "

        ''' <summary>
        ''' Owner-client list cache handle; it is set outside this module, then read and cleared by
        ''' IsValid.
        ''' </summary>
        Public Property CompositeOwnerClientID_CACHEITEM As CacheItem
        Public Property RepatAssetStatusID_CACHEITEM As CacheItem
        Public Property ReturnReasonID_CACHEITEM As CacheItem
        Public Property AssetTypeID_CACHEITEM As CacheItem
        Public Property ModelGroupID_CACHEITEM As CacheItem
        Public Property LocationID_CACHEITEM As CacheItem
        Public Property ConsignmentClientID_CACHEITEM As CacheItem

#End Region

#Region " Public Functions "

        ''' <summary>
        ''' Returns True only when every visible filter combo has a live handle. It returns at the
        ''' first combo that fails, so later combos are neither checked nor cleared in that call.
        ''' For example, if the repat-asset-status combo is visible and its handle has expired, that
        ''' handle becomes Nothing and False is returned, and ReturnReason onward is left untouched.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            ' Only a combo in the Visible permission state needs cached data; in any other state
            ' its handle may be Nothing without failing.
            If (fields.CompositeOwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible) Then
                If (CompositeOwnerClientID_CACHEITEM Is Nothing) Then
                    Return False
                End If
                ' Or evaluates both sides, so CacheExists is queried even when the expiry test
                ' alone would fail. An expiry equal to the current time counts as expired.
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerInclIndustryList.CacheExists(CompositeOwnerClientID_CACHEITEM.CacheItemID) Or CompositeOwnerClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    CompositeOwnerClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If (fields.RepatAssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible) Then
                If (RepatAssetStatusID_CACHEITEM Is Nothing) Then
                    Return False
                End If
                If Not GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetStatus.CacheExists(RepatAssetStatusID_CACHEITEM.CacheItemID) Or RepatAssetStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    RepatAssetStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If (fields.ReturnReasonIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible) Then
                If (ReturnReasonID_CACHEITEM Is Nothing) Then
                    Return False
                End If
                If Not GALROREN.Common.Helpers.APSV.DataLayer.ReturnReason.CacheExists(ReturnReasonID_CACHEITEM.CacheItemID) Or ReturnReasonID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ReturnReasonID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If (fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible) Then
                If (AssetTypeID_CACHEITEM Is Nothing) Then
                    Return False
                End If
                If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If (fields.ModelGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible) Then
                If (ModelGroupID_CACHEITEM Is Nothing) Then
                    Return False
                End If
                If Not GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup.CacheExists(ModelGroupID_CACHEITEM.CacheItemID) Or ModelGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ModelGroupID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If (fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible) Then
                If (LocationID_CACHEITEM Is Nothing) Then
                    Return False
                End If
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    LocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If (fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible) Then
                If (ConsignmentClientID_CACHEITEM Is Nothing) Then
                    Return False
                End If
                ' The consignment combo is checked against the simple client list, while the owner
                ' combo at the top uses the owner list that includes industry.
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when no visible combo failed, which includes the case where no combo is
            ' visible.
            Return True

        End Function

#End Region

    End Module

End Namespace
