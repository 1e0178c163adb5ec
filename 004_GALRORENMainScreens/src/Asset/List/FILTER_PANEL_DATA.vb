' Keeps one shared cache item for each asset-list filter combo box and decides whether all of them
' can still be reused. A Module's members are shared, so each property here holds state for the
' whole application, and other code must assign the items before IsValid can return True. IsValid
' walks the filters in a fixed order and considers only combos whose current permission is
' Visible. For each, it confirms the item is present, is still known to its data-layer cache and
' has not expired. On the first failure it clears that item and returns False, leaving the later
' items untouched.
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Screens.Asset.List.Fields
Imports Telerik.WinControls.UI

Namespace Asset.List
    Module FILTER_PANEL_DATA
#Region "Property Declarations"
        ''' <summary>
        ''' Each property holds the cache item for the combo with the matching name; Nothing means
        ''' no cached list is held yet or an earlier IsValid call discarded it.
        ''' </summary>
        Public Property LocationID_CACHEITEM As CacheItem
        Public Property InStockStockLocationStockLocationID_CACHEITEM As CacheItem
        Public Property AssetTypeID_CACHEITEM As CacheItem
        Public Property AssetModelID_CACHEITEM As CacheItem
        Public Property CompositeOwnerClientID_CACHEITEM As CacheItem
        Public Property ConsignmentClientID_CACHEITEM As CacheItem
        Public Property ServiceContractID_CACHEITEM As CacheItem
        Public Property WorkflowTypeID_CACHEITEM As CacheItem
        Public Property ModelGroupID_CACHEITEM As CacheItem
        Public Property ManufacturerID_CACHEITEM As CacheItem
        Public Property BadgeClientID_CACHEITEM As CacheItem
        Public Property LabelClientID_CACHEITEM As CacheItem
        Public Property ManufactureYear_CACHEITEM As CacheItem
        Public Property FilterAssetStatusID_CACHEITEM As CacheItem
        Public Property ReturnReasonID_CACHEITEM As CacheItem
        Public Property FilterAssetMatchTypeID_CACHEITEM As CacheItem
        Public Property FilterServiceTypeID_CACHEITEM As CacheItem
        Public Property CriticalFailureCategoryID_CACHEITEM As CacheItem
#End Region 'Property Declarations

#Region "Validate All Filters Cached Data Cache Item Methods"
        ''' <summary>
        ''' Returns True only when every visible filter combo has a live cache item; a combo whose
        ''' permission is anything other than Visible is skipped, so its item may be Nothing without
        ''' failing the check. Example: if only the location and asset type combos are visible and
        ''' both items exist and are unexpired, the result is True even though the sixteen other
        ''' items are Nothing.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            ' Permission is read from the combo at call time, so a permission change alters which
            ' items are required on the next call.
            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                ' A missing item fails at once and changes no state.
                If (LocationID_CACHEITEM Is Nothing) Then Return False

                ' The item is stale when the Location cache does not report its ID or its expiry
                ' is at or before now. Date.Compare returns 0 or less in that case, so an expiry
                ' of 10:00 checked at exactly 10:00 counts as expired. Or evaluates both operands,
                ' but the Nothing case has already returned above, so reading ExpiryDateTime never
                ' meets Nothing.
                If Not APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or
                        Date.Compare(LocationID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    ' Clearing the item forces the caller to obtain a fresh one before this check
                    ' can pass again. The method returns straight after, so items later in the
                    ' order are neither examined nor cleared in this call.
                    LocationID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            ' The in-stock location combo gets the same presence, cache and expiry test, against
            ' the stock location list cache.
            If fields.InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (InStockStockLocationStockLocationID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.StockLocation_StockLocationList.CacheExists(InStockStockLocationStockLocationID_CACHEITEM.CacheItemID) Or
                        Date.Compare(InStockStockLocationStockLocationID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    InStockStockLocationStockLocationID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            ' The asset type and asset model combos each test against their own simple-list cache.
            If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (AssetTypeID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or
                        Date.Compare(AssetTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    AssetTypeID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (AssetModelID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or
                        Date.Compare(AssetModelID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    AssetModelID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            ' The composite owner item is checked against the client owner-list cache.
            If fields.CompositeOwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (CompositeOwnerClientID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.Client_OwnerList.CacheExists(CompositeOwnerClientID_CACHEITEM.CacheItemID) Or
                        Date.Compare(CompositeOwnerClientID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    CompositeOwnerClientID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            ' The consignment client uses the simple client list cache, not the owner list, so the
            ' two client combos are validated against different caches.
            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (ConsignmentClientID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or
                        Date.Compare(ConsignmentClientID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    ConsignmentClientID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.ServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (ServiceContractID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) Or
                        Date.Compare(ServiceContractID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    ServiceContractID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.WorkflowTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (WorkflowTypeID_CACHEITEM Is Nothing) Then Return False

                ' The expiry comparison sits on one line here but applies the same
                ' at-or-before-now rule as the other blocks.
                If Not APSV.DataLayer.WorkflowType.CacheExists(WorkflowTypeID_CACHEITEM.CacheItemID) Or
                        Date.Compare(WorkflowTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then

                    WorkflowTypeID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.ModelGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (ModelGroupID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.ModelGroup_SimpleList.CacheExists(ModelGroupID_CACHEITEM.CacheItemID) Or
                        Date.Compare(ModelGroupID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    ModelGroupID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (ManufacturerID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) Or
                        Date.Compare(ManufacturerID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    ManufacturerID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            ' The badge client item is tested against the same owner-list cache as the composite
            ' owner. Only the item's own CacheItemID is checked, so separate items held in one
            ' cache pass or fail independently.
            If fields.BadgeClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (BadgeClientID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.Client_OwnerList.CacheExists(BadgeClientID_CACHEITEM.CacheItemID) Or
                        Date.Compare(BadgeClientID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    BadgeClientID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            ' The label client item is also tested against the owner-list cache, by its own
            ' CacheItemID.
            If fields.LabelClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (LabelClientID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.Client_OwnerList.CacheExists(LabelClientID_CACHEITEM.CacheItemID) Or
                        Date.Compare(LabelClientID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    LabelClientID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            ' The manufacture year item follows the same rule against its own cache; its position
            ' late in the order means it is reached only if every earlier visible filter passed.
            If fields.ManufactureYearFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (ManufactureYear_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.ManufactureYear.CacheExists(ManufactureYear_CACHEITEM.CacheItemID) Or
                        Date.Compare(ManufactureYear_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    ManufactureYear_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.FilterAssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (FilterAssetStatusID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.AssetStatus.CacheExists(FilterAssetStatusID_CACHEITEM.CacheItemID) Or
                        Date.Compare(FilterAssetStatusID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    FilterAssetStatusID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.ReturnReasonIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (ReturnReasonID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.ReturnReason.CacheExists(ReturnReasonID_CACHEITEM.CacheItemID) Or
                        Date.Compare(ReturnReasonID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    ReturnReasonID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (FilterAssetMatchTypeID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.AssetMatchType.CacheExists(FilterAssetMatchTypeID_CACHEITEM.CacheItemID) Or
                        Date.Compare(FilterAssetMatchTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    FilterAssetMatchTypeID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            ' The service type filter is checked against the cache for all service types.
            If fields.FilterServiceTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (FilterServiceTypeID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.ServiceType_All.CacheExists(FilterServiceTypeID_CACHEITEM.CacheItemID) Or
                        Date.Compare(FilterServiceTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    FilterServiceTypeID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            ' The critical failure category item is checked against the failure category list
            ' cache, the last visible combo examined.
            If fields.CriticalFailureCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If (CriticalFailureCategoryID_CACHEITEM Is Nothing) Then Return False

                If Not APSV.DataLayer.FailureCategory_List.CacheExists(CriticalFailureCategoryID_CACHEITEM.CacheItemID) Or
                        Date.Compare(CriticalFailureCategoryID_CACHEITEM.ExpiryDateTime, Date.Now) <=
                        0 Then

                    CriticalFailureCategoryID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            ' This line is reached only when every visible combo passed, so if all combos are
            ' hidden the result is True with no cache item held at all.
            Return True
        End Function
#End Region 'Validate All Filters Cached Data Cache Item Methods

    End Module
End Namespace
