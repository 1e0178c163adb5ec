' Tracks the cached lookup lists behind the filter combo boxes and checks whether they can still
' be reused. It also carries the optional IDs passed in when the screen is opened. IsValid walks
' the nine module-level cache items in a fixed order. It tests only those whose combo box has
' permission type Included. It returns False on the first one that is missing, no longer held in
' its DataLayer cache, or past its expiry. A stale item is reset to Nothing as soon as it is
' found. SpawnParameters is separate: its setters raise both spawn flags whenever a real ID is
' assigned.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Namespace SalesOrderLine_ServiceContractReq.Details
    ''' <summary>
    ''' Each property holds the handle of the cache entry last used to fill the matching filter
    ''' combo box. As module members they are shared by all code that uses this module.
    ''' </summary>
    Module FILTER_PANEL_DATA
        Public Property ConsignmentClientID_CACHEITEM As CacheItem
        Public Property AssetTypeID_CACHEITEM As CacheItem
        Public Property ReturnReasonID_CACHEITEM As CacheItem
        Public Property AssetModelID_CACHEITEM As CacheItem
        Public Property ManufacturerID_CACHEITEM As CacheItem
        ''' <summary>
        ''' The From and To years are both validated against the same DataLayer.ManufactureYear
        ''' cache, but each keeps its own handle and expiry.
        ''' </summary>
        Public Property ManufactureYearFrom_CACHEITEM As CacheItem
        Public Property ManufactureYearTo_CACHEITEM As CacheItem
        ''' <summary>
        ''' The Badge and Label clients both come from Client_OwnerList, while the consignment
        ''' client uses Client_SimpleList.
        ''' </summary>
        Public Property BadgeClientID_CACHEITEM As CacheItem
        Public Property LabelClientID_CACHEITEM As CacheItem


        ''' <summary>
        ''' Returns True only when every permitted combo box has a live cache item. Combo boxes with
        ''' any permission type other than Included are skipped, so their items may be Nothing
        ''' without failing. Checking stops at the first failure, so items later in the order are
        ''' neither tested nor cleared on that call.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Included Then
                ' A missing handle means the list was never cached or was cleared by an earlier
                ' call, so the filter data is reported invalid.
                If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
                ' Or evaluates both sides. The entry fails if the DataLayer no longer holds its ID
                ' or if its expiry is at or before now. For example, an expiry of 10:00 is already
                ' stale at exactly 10:00.
                If Not DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) _
              Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ' Clearing the handle makes later calls fail at the null check instead of
                    ' re-testing an ID that is known to be gone.
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' The same pattern repeats for each remaining combo box: permission check, null check,
            ' then cache existence and expiry against that list's own DataLayer cache.
            If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Included Then
                If AssetTypeID_CACHEITEM Is Nothing Then Return False
                If Not DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) _
                  Or AssetTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ReturnReasonIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Included Then
                If ReturnReasonID_CACHEITEM Is Nothing Then Return False
                If Not DataLayer.ReturnReason.CacheExists(ReturnReasonID_CACHEITEM.CacheItemID) _
                  Or ReturnReasonID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ReturnReasonID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Included Then
                If AssetModelID_CACHEITEM Is Nothing Then Return False
                If Not DataLayer.AssetModel_InclUnknown.CacheExists(AssetModelID_CACHEITEM.CacheItemID) _
                  Or AssetModelID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    AssetModelID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Included Then
                If ManufacturerID_CACHEITEM Is Nothing Then Return False
                If Not DataLayer.Manufacturer_InclUnknown.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) _
                  Or ManufacturerID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ManufacturerID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ManufactureYearFromFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Included Then
                If ManufactureYearFrom_CACHEITEM Is Nothing Then Return False
                If Not DataLayer.ManufactureYear.CacheExists(ManufactureYearFrom_CACHEITEM.CacheItemID) _
                  Or ManufactureYearFrom_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ManufactureYearFrom_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ManufactureYearToFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Included Then
                If ManufactureYearTo_CACHEITEM Is Nothing Then Return False
                If Not DataLayer.ManufactureYear.CacheExists(ManufactureYearTo_CACHEITEM.CacheItemID) _
                  Or ManufactureYearTo_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ManufactureYearTo_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.BadgeClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Included Then
                If BadgeClientID_CACHEITEM Is Nothing Then Return False
                If Not DataLayer.Client_OwnerList.CacheExists(BadgeClientID_CACHEITEM.CacheItemID) _
                  Or BadgeClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    BadgeClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            If fields.LabelClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Included Then
                If LabelClientID_CACHEITEM Is Nothing Then Return False
                If Not DataLayer.Client_OwnerList.CacheExists(LabelClientID_CACHEITEM.CacheItemID) _
                  Or LabelClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    LabelClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when no permitted item failed, which includes the case where no combo
            ' box is Included at all.
            Return True
        End Function

    End Module

    ''' <summary>
    ''' Holds the values handed to the screen when it is spawned. Setting either ID marks the call
    ''' as carrying a spawn value and a visible filter value.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        ''' <summary>
        ''' Both flags start False and are changed only by the ID setters below.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _AssetTypeID As Integer? = Nothing
        Public Property AssetTypeID As Integer?
            Get
                Return _AssetTypeID
            End Get
            Set(value As Integer?)
                _AssetTypeID = value
                ' The flags are only ever raised, never lowered. Assigning 5 and then Nothing
                ' leaves _AssetTypeID as Nothing, but both flags stay True.
                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _ConsignmentClientID As Integer? = Nothing
        Public Property ConsignmentClientID As Integer?
            Get
                Return _ConsignmentClientID
            End Get
            Set(value As Integer?)
                _ConsignmentClientID = value
                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set

        End Property

    End Class

End Namespace
