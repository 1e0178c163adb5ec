' Keeps one cached lookup handle per filter combo box of the SalesOrderLine_MoreWorkReq list, and
' decides whether all of them can still be reused. IsValid walks the combos in a fixed order. For
' each combo whose current permission type is Data, the handle must be set, must be present in the
' matching DataLayer cache and must expire after the current time. The first stale handle is
' cleared and the whole check fails at once, leaving the remaining handles untouched. The
' properties are module-level, so their values are shared by every caller in the process and
' persist between calls.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV
Imports RalnoRo.WinForms.Controls.Base

Namespace SalesOrderLine_MoreWorkReq.List
Module FILTER_PANEL_DATA
    ''' <summary>
    ''' Each handle pairs a CacheItemID with an ExpiryDateTime. Nothing means no cache entry is
    ''' recorded for that combo, which IsValid treats as invalid whenever that combo's permission
    ''' type is Data.
    ''' </summary>
    Public Property LocationID_CACHEITEM() As CacheItem
    Public Property InStockStockLocationStockLocationID_CACHEITEM() As CacheItem
    Public Property AssetTypeID_CACHEITEM() As CacheItem
    Public Property AssetModelID_CACHEITEM() As CacheItem
    Public Property ConsignmentClientID_CACHEITEM() As CacheItem
    Public Property CompositeOwnerClientID_CACHEITEM() As CacheItem
    Public Property ServiceContractID_CACHEITEM() As CacheItem
    Public Property WorkflowTypeID_CACHEITEM() As CacheItem
    Public Property ModelGroupID_CACHEITEM() As CacheItem
    Public Property FilterAssetMatchTypeID_CACHEITEM() As CacheItem
    Public Property FilterAssetStatusID_CACHEITEM() As CacheItem
    Public Property ReturnReasonID_CACHEITEM() As CacheItem
    Public Property ManufacturerID_CACHEITEM() As CacheItem

    ''' <summary>
    ''' Returns True only when every Data-permission combo has a live cache handle. Combos with any
    ''' other permission type are skipped, so if no combo has Data the result is True even when all
    ''' handles are Nothing.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        ' CType throws InvalidCastException if the control does not derive from BaseControl, so
        ' each combo reached through fields must be a BaseControl.
        If CType(fields.LocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            ' A missing handle fails without clearing anything, since there is nothing to clear.
            If LocationID_CACHEITEM Is Nothing Then Return False
            ' Or does not short-circuit, so CacheExists is queried and ExpiryDateTime is read even
            ' when one side already decides the result. Compare returning 0 counts as expired: an
            ' expiry equal to Date.Now fails, and one a tick later passes. Date.Now is local time,
            ' so expiry values are compared against the local clock.
            If Not DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or Date.Compare(LocationID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                ' Clearing the stale handle makes the next call fail at the Nothing check without
                ' querying the cache again.
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' Each block repeats the same checks against its own DataLayer cache. The first failure
        ' returns, so handles for combos later in the order are neither checked nor cleared.
        If CType(fields.InStockStockLocationStockLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If InStockStockLocationStockLocationID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.StockLocation_StockLocationList.CacheExists(InStockStockLocationStockLocationID_CACHEITEM.CacheItemID) Or Date.Compare(InStockStockLocationStockLocationID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                InStockStockLocationStockLocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CType(fields.AssetTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If AssetTypeID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or Date.Compare(AssetTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CType(fields.AssetModelIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If AssetModelID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or Date.Compare(AssetModelID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' The consignment and owner combos both hold client handles but are checked against
        ' different caches, Client_SimpleList here and Client_OwnerList below. A handle that is
        ' valid for one of them need not exist in the other.
        If CType(fields.ConsignmentClientIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or Date.Compare(ConsignmentClientID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CType(fields.CompositeOwnerClientIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If CompositeOwnerClientID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.Client_OwnerList.CacheExists(CompositeOwnerClientID_CACHEITEM.CacheItemID) Or Date.Compare(CompositeOwnerClientID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                CompositeOwnerClientID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CType(fields.ServiceContractIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If ServiceContractID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) Or Date.Compare(ServiceContractID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                ServiceContractID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CType(fields.WorkflowTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If WorkflowTypeID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.WorkflowType.CacheExists(WorkflowTypeID_CACHEITEM.CacheItemID) Or Date.Compare(WorkflowTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                WorkflowTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CType(fields.ModelGroupIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If ModelGroupID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.ModelGroup_SimpleList.CacheExists(ModelGroupID_CACHEITEM.CacheItemID) Or Date.Compare(ModelGroupID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                ModelGroupID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CType(fields.FilterAssetMatchTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If FilterAssetMatchTypeID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.AssetMatchType.CacheExists(FilterAssetMatchTypeID_CACHEITEM.CacheItemID) Or Date.Compare(FilterAssetMatchTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                FilterAssetMatchTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CType(fields.FilterAssetStatusIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If FilterAssetStatusID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.AssetStatus.CacheExists(FilterAssetStatusID_CACHEITEM.CacheItemID) Or Date.Compare(FilterAssetStatusID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                FilterAssetStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CType(fields.ReturnReasonIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If ReturnReasonID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.ReturnReason.CacheExists(ReturnReasonID_CACHEITEM.CacheItemID) Or Date.Compare(ReturnReasonID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                ReturnReasonID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CType(fields.ManufacturerIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Data Then
            If ManufacturerID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) Or Date.Compare(ManufacturerID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                ManufacturerID_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' This line is reached only when every Data-permission combo has passed its checks, and no
        ' handle is changed on this path.
        Return True
    End Function

End Module
End Namespace
