' Three modules keep references to the cached data behind one screen: the details form with its
' three lookup combo boxes, the results grid, and the filter panel's four filter combo boxes. Each
' IsValid asks the matching data-layer list whether its cache entry still exists and checks the
' entry's expiry time. The checks run in a fixed order and stop at the first failure. The failing
' reference is set to Nothing and False is returned, so later references are not examined in that
' call.
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_ForeignAssetDecisionInProgress.Details

	''' <summary>
	''' Holds the main details cache item plus one optional cache item for each lookup combo box on
	''' the details form.
	''' </summary>
	Module SCREENDATA

		#Region "Declarations"

		Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

		Property ForeignAssetDecisionIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

		Property ServiceContractIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

		Property SuggestedOwnerClientIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

		#End Region

		''' <summary>
		''' The main item is required, but each combo item is checked only when it is set. A combo
		''' item that is Nothing does not make the result False.
		''' </summary>
		Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False

            ' An entry counts as stale if the data layer no longer holds it or its expiry is not
            ' in the future. For example, an item expiring at 10:00:00 that is checked at 10:00:00
            ' fails. Clearing the reference means the next call returns False at the Nothing check
            ' above.
            If Not APSV.DataLayer.Client_Simple.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' Once cleared, this item is Nothing, so a later call skips this block instead of
            ' failing on it again.
            If ForeignAssetDecisionIDComboBox_CACHEITEM IsNot Nothing Then
                If Not APSV.DataLayer.ForeignAssetDecision.CacheExists(ForeignAssetDecisionIDComboBox_CACHEITEM.CacheItemID) Or ForeignAssetDecisionIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ForeignAssetDecisionIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If ServiceContractIDComboBox_CACHEITEM IsNot Nothing Then
                If Not APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractIDComboBox_CACHEITEM.CacheItemID) Or ServiceContractIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ServiceContractIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If SuggestedOwnerClientIDComboBox_CACHEITEM IsNot Nothing Then
                If Not APSV.DataLayer.Client_OwnerList.CacheExists(SuggestedOwnerClientIDComboBox_CACHEITEM.CacheItemID) Or SuggestedOwnerClientIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    SuggestedOwnerClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module

    ''' <summary>
    ''' Holds the cache reference for the grid's list and an optional cache reference for its
    ''' service-contract column.
    ''' </summary>
    Module Grid_DATA

        Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Property ServiceContractID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' The grid list is checked against its own data-layer cache. The service-contract item
            ' is checked against the same list type that the details form uses.
            If Not APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheExists(CacheItem.CacheItemID) Or
           CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            If ServiceContractID_CACHEITEM IsNot Nothing Then
                If Not APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) Or ServiceContractID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ServiceContractID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

    End Module

    ''' <summary>
    ''' Holds one cache reference for each filter combo box. A reference is only required while its
    ''' combo's permission type is 1.
    ''' </summary>
    Module FILTER_PANEL_DATA

        #Region "Declarations"

        Property AssetTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Property AssetModelID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Property ForeignAssetActionTextID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Property CompositeBadgeLabelClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        #End Region

        ''' <summary>
        ''' A filter item is examined only when its combo's CurrentPermissionType equals 1. In that
        ''' case a missing item fails at once. For any other permission type the item is ignored,
        ''' even if it is Nothing or expired.
        ''' </summary>
        Function IsValid(fields As Fields) As Boolean

            If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = 1 Then
                If AssetTypeID_CACHEITEM Is Nothing Then Return False
                If Not APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = 1 Then
                If AssetModelID_CACHEITEM Is Nothing Then Return False
                If Not APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    AssetModelID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ForeignAssetActionTextIDFilterComboBox.ControlPermissions.CurrentPermissionType = 1 Then
                If ForeignAssetActionTextID_CACHEITEM Is Nothing Then Return False
                If Not APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheExists(ForeignAssetActionTextID_CACHEITEM.CacheItemID) Or ForeignAssetActionTextID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ForeignAssetActionTextID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' The composite-badge filter is checked against the same owner client list as the
            ' details form's suggested-owner combo, but each keeps its own cache reference.
            If fields.CompositeBadgeLabelClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = 1 Then
                If CompositeBadgeLabelClientID_CACHEITEM Is Nothing Then Return False
                If Not APSV.DataLayer.Client_OwnerList.CacheExists(CompositeBadgeLabelClientID_CACHEITEM.CacheItemID) Or CompositeBadgeLabelClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    CompositeBadgeLabelClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            ' Reached only when every combo whose permission type is 1 has a live, unexpired cache
            ' entry.
            Return True

        End Function

    End Module
End Namespace
