' Holds one cached lookup handle for each filter combo box on the movement list filter panel, and
' checks whether those handles can still be reused. The handles are module-level properties, so
' every caller in the assembly shares them. IsValid visits the combo boxes in a fixed order. For
' each one whose control permission is Full, the handle must be set, still present in its matching
' data-layer cache, and not yet expired. The first handle that fails is reset to Nothing and the
' check stops with False, so a cleared handle stays Nothing until other code assigns a new one.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Security

Namespace Movement.List
Friend Module FILTER_PANEL_DATA
    ''' <summary>
    ''' Each property below is the cache handle for the combo box of the same prefix. IsValid can
    ''' only set a property back to Nothing; it never fills one.
    ''' </summary>
    Public Property FromLocationID_CACHEITEM As DAL.Framework.CacheItem
    Public Property MovementTypeID_CACHEITEM As DAL.Framework.CacheItem
    Public Property ConsignmentClientID_CACHEITEM As DAL.Framework.CacheItem
    Public Property CompositeOwnerClientID_CACHEITEM As DAL.Framework.CacheItem
    Public Property DispatchOrderID_CACHEITEM As DAL.Framework.CacheItem
    ''' <summary>
    ''' This handle is checked against the same dispatch-order cache as DispatchOrderID_CACHEITEM,
    ''' not a separate list.
    ''' </summary>
    Public Property ChargeableDispatchOrderID_CACHEITEM As DAL.Framework.CacheItem
    Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem
    Public Property AssetModelID_CACHEITEM As DAL.Framework.CacheItem
    Public Property WorkflowTypeID_CACHEITEM As DAL.Framework.CacheItem
    Public Property ServiceContractID_CACHEITEM As DAL.Framework.CacheItem
    Public Property ModelGroupID_CACHEITEM As DAL.Framework.CacheItem
    Public Property ReturnReasonID_CACHEITEM As DAL.Framework.CacheItem
    Public Property ManufacturerID_CACHEITEM As DAL.Framework.CacheItem
    Public Property AddedByUID_CACHEITEM As DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns True only when every Full-permission combo box has a live handle. The blocks run top
    ''' to bottom and return at the first failure, so handles after a failing one are neither
    ''' checked nor cleared. Example: FromLocation is Full and live, MovementType is not Full with a
    ''' Nothing handle, and ConsignmentClient is Full but expired. Then only
    ''' ConsignmentClientID_CACHEITEM is cleared, the result is False, and CompositeOwnerClient
    ''' onward is never examined.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        ' Combo boxes whose permission is anything other than Full are skipped entirely. A Nothing
        ' or stale handle for them never makes the result False and is never cleared.
        If fields.FromLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            ' A handle that was never set, or was cleared by an earlier call, fails at once
            ' without querying the cache.
            If FromLocationID_CACHEITEM Is Nothing Then
                Return False
            Else
                ' A handle is stale if the data layer no longer knows its CacheItemID or its
                ' expiry is at or before the current local time. An expiry exactly equal to
                ' Date.Now therefore counts as stale; an expiry one second later passes.
                If (Not Helpers.APSV.DataLayer.Location.CacheExists(FromLocationID_CACHEITEM.CacheItemID) Or FromLocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    ' Clearing the handle makes the next call fail on the Nothing check above, and
                    ' keeps a dead ID from being reused.
                    FromLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.MovementTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If MovementTypeID_CACHEITEM Is Nothing Then
                Return False
            Else
                If (Not Helpers.APSV.DataLayer.MovementType_SimpleList.CacheExists(MovementTypeID_CACHEITEM.CacheItemID) Or MovementTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    MovementTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If ConsignmentClientID_CACHEITEM Is Nothing Then
                Return False
            Else
                If (Not Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.CompositeOwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If CompositeOwnerClientID_CACHEITEM Is Nothing Then
                Return False
            Else
                If (Not Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(CompositeOwnerClientID_CACHEITEM.CacheItemID) Or CompositeOwnerClientID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    CompositeOwnerClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.DispatchOrderIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If DispatchOrderID_CACHEITEM Is Nothing Then
                Return False
            Else
                If (Not Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheExists(DispatchOrderID_CACHEITEM.CacheItemID) Or DispatchOrderID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    DispatchOrderID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.ChargeableDispatchOrderIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If ChargeableDispatchOrderID_CACHEITEM Is Nothing Then
                Return False
            Else
                ' Shares DispatchOrder_SimpleList with the DispatchOrderID block above, so both
                ' handles are judged against the same cache.
                If (Not Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheExists(ChargeableDispatchOrderID_CACHEITEM.CacheItemID) Or ChargeableDispatchOrderID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    ChargeableDispatchOrderID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If AssetTypeID_CACHEITEM Is Nothing Then
                Return False
            Else
                If (Not Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If AssetModelID_CACHEITEM Is Nothing Then
                Return False
            Else
                If (Not Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    AssetModelID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.WorkflowTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If WorkflowTypeID_CACHEITEM Is Nothing Then
                Return False
            Else
                ' The workflow, return reason and manufacturer handles are checked against caches
                ' without the _SimpleList suffix, unlike most of the others.
                If (Not Helpers.APSV.DataLayer.WorkflowType.CacheExists(WorkflowTypeID_CACHEITEM.CacheItemID) Or WorkflowTypeID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    WorkflowTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.ServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If ServiceContractID_CACHEITEM Is Nothing Then
                Return False
            Else
                If (Not Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) Or ServiceContractID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    ServiceContractID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.ModelGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If ModelGroupID_CACHEITEM Is Nothing Then
                Return False
            Else
                If (Not Helpers.APSV.DataLayer.ModelGroup_SimpleList.CacheExists(ModelGroupID_CACHEITEM.CacheItemID) Or ModelGroupID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    ModelGroupID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.ReturnReasonIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If ReturnReasonID_CACHEITEM Is Nothing Then
                Return False
            Else
                If (Not Helpers.APSV.DataLayer.ReturnReason.CacheExists(ReturnReasonID_CACHEITEM.CacheItemID) Or ReturnReasonID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    ReturnReasonID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If ManufacturerID_CACHEITEM Is Nothing Then
                Return False
            Else
                If (Not Helpers.APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) Or ManufacturerID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    ManufacturerID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.AddedByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If AddedByUID_CACHEITEM Is Nothing Then
                Return False
            Else
                ' The added-by handle is checked against the database user list cache.
                If (Not Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(AddedByUID_CACHEITEM.CacheItemID) Or AddedByUID_CACHEItem.ExpiryDateTime <= Date.Now) Then
                    AddedByUID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If

        ' Reached only when no Full-permission block failed. If no combo box has Full permission,
        ' the result is True even when every handle is Nothing.
        Return True
    End Function
End Module
End Namespace
