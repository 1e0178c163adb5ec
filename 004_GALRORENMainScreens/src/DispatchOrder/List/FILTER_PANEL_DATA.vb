' Holds one cache handle for each filter combo box on the dispatch order list filter panel, and
' decides whether all of them can still be reused. IsValid checks six filters in a fixed order. A
' filter counts only when its combo box permission is Enabled, and then it needs a stored handle
' whose ID the matching data layer cache still holds and whose expiry is still in the future. The
' first filter that fails stops the check with False, and an existing but stale handle is set to
' Nothing. The handles are module-level, so every caller in the process shares them.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Services


Namespace DispatchOrder.List


    Module FILTER_PANEL_DATA


        ''' <summary>
        ''' Each property holds the cache handle for one filter list. Nothing means no list has been
        ''' stored yet, or the last check found the stored one stale.
        ''' </summary>
        Public Property FilterDispatchOrderStatusID_CACHEITEM As CacheItem = Nothing
        Public Property DispatchOrderPriorityID_CACHEITEM As CacheItem = Nothing
        Public Property DispatchOrderTypeID_CACHEITEM As CacheItem = Nothing
        Public Property ConsignmentClientID_CACHEITEM As CacheItem = Nothing
        Public Property OwnerClientID_CACHEITEM As CacheItem = Nothing
        Public Property DispatchToClientID_CACHEITEM As CacheItem = Nothing

        ''' <summary>
        ''' Filters whose combo box is not Enabled are skipped, so their handles may stay Nothing
        ''' without making the result False.
        ''' </summary>
        Public Function IsValid(ByVal fields As [Fields]) As Boolean


            ' FilterDispatchOrderStatusID
            If fields.FilterDispatchOrderStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                ' A missing handle fails at once and is left as Nothing, with no cache lookup.
                If FilterDispatchOrderStatusID_CACHEITEM Is Nothing Then Return False
                ' VB's Or does not short-circuit, so the cache lookup and the expiry comparison
                ' both always run. Expiry equal to the current time already counts as stale:
                ' expiry 10:00:00 checked at 10:00:00 makes <= True, so the handle is dropped.
                If APSV.DataLayer.DispatchOrderStatus.CacheExists(FilterDispatchOrderStatusID_CACHEITEM.CacheItemID) = False Or _
                   FilterDispatchOrderStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ' Clearing the handle makes the next call fail at the Nothing check instead of
                    ' querying the cache again.
                    FilterDispatchOrderStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            ' DispatchOrderPriorityID
            If fields.DispatchOrderPriorityIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If DispatchOrderPriorityID_CACHEITEM Is Nothing Then Return False
                If APSV.DataLayer.DispatchOrderPriority.CacheExists(DispatchOrderPriorityID_CACHEITEM.CacheItemID) = False Or _
                   DispatchOrderPriorityID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    DispatchOrderPriorityID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            ' DispatchOrderTypeID
            If fields.DispatchOrderTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If DispatchOrderTypeID_CACHEITEM Is Nothing Then Return False
                If APSV.DataLayer.DispatchOrderType.CacheExists(DispatchOrderTypeID_CACHEITEM.CacheItemID) = False Or _
                   DispatchOrderTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    DispatchOrderTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            ' ConsignmentClientID
            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
                ' The consignment and dispatch-to filters are both checked against
                ' Client_SimpleList, while the owner filter uses Client_OwnerList.
                If APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False Or _
                   ConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            ' OwnerClientID
            If fields.OwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If OwnerClientID_CACHEITEM Is Nothing Then Return False
                If APSV.DataLayer.Client_OwnerList.CacheExists(OwnerClientID_CACHEITEM.CacheItemID) = False Or _
                   OwnerClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    OwnerClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            ' DispatchToClientID
            If fields.DispatchToClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If DispatchToClientID_CACHEITEM Is Nothing Then Return False
                If APSV.DataLayer.Client_SimpleList.CacheExists(DispatchToClientID_CACHEITEM.CacheItemID) = False Or _
                   DispatchToClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    DispatchToClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            ' Reached when each of the six filters is either not Enabled or holds a live handle,
            ' which includes the case where none is Enabled.
            Return True
        End Function


    End Module


End Namespace
