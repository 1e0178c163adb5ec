Imports GALROREN.Common.Helpers.APSV.DataLayer
Namespace SalesOrderLine_DispatchApproval.Details
''' <summary>
''' Holds one cache item per lookup list behind the filter panel's combo boxes. IsValid checks each
''' item against its list's CacheExists by CacheItemID.
''' </summary>
Friend Module FILTER_PANEL_DATA

#Region "MULTI VALUE REFERENCES TO CACHE: - Client_SimpleList - [ConsignmentClientID]"
    ''' <summary>
    ''' The two client filters use different lists: Client_SimpleList here and Client_OwnerList for
    ''' OwnerClientID. Their items are not interchangeable.
    ''' </summary>
    Private _ConsignmentClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Module members are Shared, so this one value is seen by every caller in the assembly. The
    ''' setter stores any reference, including Nothing, without checking it against
    ''' Client_SimpleList.
    ''' </summary>
    Public Property ConsignmentClientID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            ' Returns the stored reference as is, even when it has expired. Only IsValid tests
            ' ExpiryDateTime and CacheExists, so read this after a True result if a live item is
            ' needed.
            Return _ConsignmentClientID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            ' IsValid also writes here, assigning Nothing when the item is stale. A value set by a
            ' caller can therefore be dropped by a later validity check.
            _ConsignmentClientID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - Client_OwnerList - [OwnerClientID]"
    ''' <summary>
    ''' Starts as Nothing. While OwnerClientIDFilterComboBox is ViewOnly, IsValid returns False at
    ''' this item until a caller sets it.
    ''' </summary>
    Private _OwnerClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' A plain pass-through. Whatever item is stored here is looked up by its CacheItemID in
    ''' Client_OwnerList during IsValid, whichever list it was taken from.
    ''' </summary>
    Public Property OwnerClientID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _OwnerClientID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _OwnerClientID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - AssetType_SimpleList - [AssetTypeID]"
    ''' <summary>
    ''' Starts as Nothing, so a ViewOnly AssetType combo box makes IsValid return False until this
    ''' is set.
    ''' </summary>
    Private _AssetTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property AssetTypeID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _AssetTypeID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _AssetTypeID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - AssetModel_SimpleList - [AssetModelID]"
    Private _AssetModelID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Nothing here ties this item to AssetTypeID_CACHEITEM, so the two can be set or cleared
    ''' independently of each other.
    ''' </summary>
    Public Property AssetModelID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _AssetModelID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _AssetModelID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - WorkflowType - [WorkflowTypeID]"
    ''' <summary>
    ''' Checked against the WorkflowType list, whose name lacks the _SimpleList suffix used by
    ''' several other blocks. Use that exact name when copying a block.
    ''' </summary>
    Private _WorkflowTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property WorkflowTypeID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _WorkflowTypeID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _WorkflowTypeID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - ServiceContract_SimpleList - [ServiceContractID]"
    Private _ServiceContractID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Checked against ServiceContract_SimpleList in IsValid. IsValid reads only its CacheItemID
    ''' and ExpiryDateTime, never the selected values it carries.
    ''' </summary>
    Public Property ServiceContractID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _ServiceContractID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _ServiceContractID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - ModelGroup_SimpleList - [ModelGroupID]"
    Private _ModelGroupID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Like every property in this module, the setter has no side effects. Assigning an item does
    ''' not refresh or register it with ModelGroup_SimpleList.
    ''' </summary>
    Public Property ModelGroupID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _ModelGroupID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _ModelGroupID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - Location - [LocationID]"
    ''' <summary>
    ''' The backing list is Location, without a suffix. IsValid keys the lookup on CacheItemID
    ''' alone.
    ''' </summary>
    Private _LocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property LocationID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _LocationID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _LocationID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - AssetMatchType - [FilterAssetMatchTypeID]"
    ''' <summary>
    ''' This item is checked against AssetMatchType, and FilterAssetStatusID's item is checked
    ''' against AssetStatus.
    ''' </summary>
    Private _FilterAssetMatchTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' The getter and setter do no checks. The pairing of this item with AssetMatchType exists only
    ''' in the code of IsValid.
    ''' </summary>
    Public Property FilterAssetMatchTypeID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _FilterAssetMatchTypeID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _FilterAssetMatchTypeID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - AssetStatus - [FilterAssetStatusID]"
    Private _FilterAssetStatusID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property FilterAssetStatusID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _FilterAssetStatusID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _FilterAssetStatusID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - ReturnReason - [ReturnReasonID]"
    ''' <summary>
    ''' The item is checked against the ReturnReason list. It is cleared only when its combo box is
    ''' ViewOnly and every earlier check in IsValid passed.
    ''' </summary>
    Private _ReturnReasonID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ReturnReasonID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _ReturnReasonID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _ReturnReasonID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - Manufacturer - [ManufacturerID]"
    Private _ManufacturerID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' A plain get and set over the Manufacturer item. A Nothing stored here fails IsValid only
    ''' while ManufacturerIDFilterComboBox is ViewOnly.
    ''' </summary>
    Public Property ManufacturerID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _ManufacturerID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _ManufacturerID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - FailureCategory_List - [FailureCategoryID]"
    ''' <summary>
    ''' The backing list is FailureCategory_List, with the _List suffix rather than _SimpleList.
    ''' </summary>
    Private _FailureCategoryID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property FailureCategoryID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _FailureCategoryID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _FailureCategoryID_CACHEITEM = value
        End Set
    End Property
#End Region

#Region "MULTI VALUE REFERENCES TO CACHE: - RepatAssetDecision - [RepatAssetDecisionID]"
    Private _RepatAssetDecisionID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' The last property checked by IsValid. A stale value here is found only after all twelve
    ''' earlier ViewOnly checks pass.
    ''' </summary>
    Public Property RepatAssetDecisionID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _RepatAssetDecisionID_CACHEITEM
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _RepatAssetDecisionID_CACHEITEM = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Returns True when every combo box with ViewOnly permission still has a live cache item.
    ''' Combo boxes with any other permission type are not checked, so their items may be Nothing or
    ''' stale and still pass. fields is dereferenced at once, so it must not be Nothing. A new combo
    ''' box needs its own property and block here, or its cache is never checked.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

#Region "MULTI VALUE REFERENCES TO CACHE: - Client_SimpleList - [ConsignmentClientID]"
        ' Checks run in a fixed order and return at the first failure. Items further down are
        ' neither checked nor cleared in that call. For example, if this item is missing, a stale
        ' OwnerClientID item stays set until a later call reaches it.
        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            ' A missing item fails without changing anything. Only a present but stale item is
            ' cleared.
            If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
            ' Or evaluates both conditions, and the item is non-null at this point. An item whose
            ' ExpiryDateTime equals now is already expired.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ' After clearing, the next call fails at the Nothing test until the item is set
                ' again.
                ConsignmentClientID_CACHEITEM = Nothing
                ' The caller gets the same False as for a missing item, but the property is now
                ' Nothing, so the stale item cannot be read back afterwards.
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - Client_OwnerList - [OwnerClientID]"
        ' Client_OwnerList, not Client_SimpleList, backs the owner filter.
        If fields.OwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            ' For example, if the ConsignmentClientID box is not ViewOnly and this box is, a
            ' Nothing item returns False here. The consignment item is never looked at.
            If OwnerClientID_CACHEITEM Is Nothing Then Return False
            ' For example, an item with ExpiryDateTime 14:30:00 passes at 14:29:59 if
            ' Client_OwnerList still holds its CacheItemID. At 14:30:00 it fails, because the
            ' comparison is less than or equal.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(OwnerClientID_CACHEITEM.CacheItemID) Or OwnerClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ' Cleared through the property, so the module-wide value changes for every other
                ' reader in the assembly.
                OwnerClientID_CACHEITEM = Nothing
                ' The later blocks in IsValid do not run on this call.
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - AssetType_SimpleList - [AssetTypeID]"
        ' The permission is read fresh on each call. A box that becomes ViewOnly after its item
        ' was set is checked from the next call onward.
        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            If AssetTypeID_CACHEITEM Is Nothing Then Return False
            ' ExpiryDateTime is compared with the local clock, DateTime.Now. The item fails as
            ' soon as either the list no longer reports its CacheItemID or that moment has
            ' arrived.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - AssetModel_SimpleList - [AssetModelID]"
        If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            If AssetModelID_CACHEITEM Is Nothing Then Return False
            ' Checked against AssetModel_SimpleList only. The AssetType item validated just above
            ' has no bearing on this result.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - WorkflowType - [WorkflowTypeID]"
        If fields.WorkflowTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            If WorkflowTypeID_CACHEITEM Is Nothing Then Return False
            ' The item is looked up in WorkflowType. An item removed from that list fails even if
            ' its ExpiryDateTime is still in the future.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.WorkflowType.CacheExists(WorkflowTypeID_CACHEITEM.CacheItemID) Or WorkflowTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                WorkflowTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - ServiceContract_SimpleList - [ServiceContractID]"
        If fields.ServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            If ServiceContractID_CACHEITEM Is Nothing Then Return False
            ' The same two-part test applies: membership in ServiceContract_SimpleList by
            ' CacheItemID, then expiry against DateTime.Now.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) Or ServiceContractID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ServiceContractID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - ModelGroup_SimpleList - [ModelGroupID]"
        If fields.ModelGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            If ModelGroupID_CACHEITEM Is Nothing Then Return False
            ' If ModelGroup_SimpleList has dropped this CacheItemID, the item is cleared here even
            ' though it has not expired.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.CacheExists(ModelGroupID_CACHEITEM.CacheItemID) Or ModelGroupID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ModelGroupID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - Location - [LocationID]"
        If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            If LocationID_CACHEITEM Is Nothing Then Return False
            ' For example, with LocationID_CACHEITEM expiring in an hour but absent from Location,
            ' the call clears it and returns False. Blocks from AssetMatchType onward stay
            ' unchecked.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - AssetMatchType - [FilterAssetMatchTypeID]"
        If fields.FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            If FilterAssetMatchTypeID_CACHEITEM Is Nothing Then Return False
            ' Checked against AssetMatchType. Placing another list's item in this property makes
            ' the lookup use the wrong list.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetMatchType.CacheExists(FilterAssetMatchTypeID_CACHEITEM.CacheItemID) Or FilterAssetMatchTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                FilterAssetMatchTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - AssetStatus - [FilterAssetStatusID]"
        ' Gated on the FilterAssetStatusID combo box but checked against the AssetStatus list.
        If fields.FilterAssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            ' Reached only when all eight earlier ViewOnly checks passed on this call.
            If FilterAssetStatusID_CACHEITEM Is Nothing Then Return False
            ' The item is looked up in AssetStatus by its CacheItemID, then its expiry is tested
            ' against DateTime.Now.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.CacheExists(FilterAssetStatusID_CACHEITEM.CacheItemID) Or FilterAssetStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                FilterAssetStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - ReturnReason - [ReturnReasonID]"
        If fields.ReturnReasonIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            If ReturnReasonID_CACHEITEM Is Nothing Then Return False
            ' The ReturnReason lookup follows the same rule as the blocks above: either a missing
            ' CacheItemID or expiry fails the item.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.ReturnReason.CacheExists(ReturnReasonID_CACHEITEM.CacheItemID) Or ReturnReasonID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ReturnReasonID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - Manufacturer - [ManufacturerID]"
        If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            If ManufacturerID_CACHEITEM Is Nothing Then Return False
            ' When ManufacturerIDFilterComboBox is ViewOnly, a failure here leaves the
            ' FailureCategory and RepatAssetDecision items unexamined.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) Or ManufacturerID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ManufacturerID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - FailureCategory_List - [FailureCategoryID]"
        If fields.FailureCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            If FailureCategoryID_CACHEITEM Is Nothing Then Return False
            ' Checked against FailureCategory_List. An expired item is cleared even if the list
            ' still reports its CacheItemID.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.FailureCategory_List.CacheExists(FailureCategoryID_CACHEITEM.CacheItemID) Or FailureCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                FailureCategoryID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region
#Region "MULTI VALUE REFERENCES TO CACHE: - RepatAssetDecision - [RepatAssetDecisionID]"
        ' This is the last check. Reaching Return True means every ViewOnly combo box passed.
        If fields.RepatAssetDecisionIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly Then
            If RepatAssetDecisionID_CACHEITEM Is Nothing Then Return False
            ' Checked against RepatAssetDecision. With all thirteen boxes ViewOnly, a True result
            ' needs all thirteen items present, listed and unexpired.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheExists(RepatAssetDecisionID_CACHEITEM.CacheItemID) Or RepatAssetDecisionID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ' Clearing the last item follows the same rule as every other block, so the next
                ' call fails at the Nothing test until a caller sets it again.
                RepatAssetDecisionID_CACHEITEM = Nothing
                Return False
            End If
        End If
#End Region

        ' This is also reached when no combo box is ViewOnly, in which case no item was checked.
        Return True

    End Function

End Module
End Namespace
