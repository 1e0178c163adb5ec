' Keeps one cache handle per filter combo box and checks them all together. IsValid walks the six
' filters in a fixed order. Only a filter whose combo box currently has editing permission must
' hold a live handle; the others are skipped. The first missing, vanished or expired handle stops
' the walk with False. A vanished or expired handle is also reset to Nothing, so the caller sees
' it as absent. Each handle is checked against its own DataLayer list.
Imports System.Drawing.Color
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Types
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Controls
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Forms.Base

Namespace ClientPrice.Details
Module FILTER_PANEL_DATA

    ''' <summary>
    ''' These are module-level, so every caller in the process shares them until IsValid clears one.
    ''' </summary>
    Public Property ClientID_CACHEITEM As CacheItem
    Public Property InvoiceLineTypeID_CACHEITEM As CacheItem
    Public Property AssetTypeID_CACHEITEM As CacheItem
    Public Property SmartMeterGroupID_CACHEITEM As CacheItem
    Public Property HazardGroupID_CACHEITEM As CacheItem
    Public Property AssetModelID_CACHEITEM As CacheItem

    Public Function IsValid(Fields As Fields) As Boolean

        ' For example, if only AssetTypeIDFilterComboBox has editing permission, only
        ' AssetTypeID_CACHEITEM is checked. The other five handles may then be Nothing without
        ' failing.
        If Fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.EditingPermission Then
            ' A missing handle returns False at once, and the filters after it are not checked.
            If ClientID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.Client_OwnerList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Fields.InvoiceLineTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.EditingPermission Then
            If InvoiceLineTypeID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.InvoiceLineType_SimpleList.CacheExists(InvoiceLineTypeID_CACHEITEM.CacheItemID) Or InvoiceLineTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                InvoiceLineTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.EditingPermission Then
            If AssetTypeID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Fields.SmartMeterGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.EditingPermission Then
            If SmartMeterGroupID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.SmartMeterGroup.CacheExists(SmartMeterGroupID_CACHEITEM.CacheItemID) Or SmartMeterGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                SmartMeterGroupID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Fields.HazardGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.EditingPermission Then
            If HazardGroupID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.HazardGroup.CacheExists(HazardGroupID_CACHEITEM.CacheItemID) Or HazardGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                HazardGroupID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.EditingPermission Then
            If AssetModelID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' This is reached when every filter is either not editable or has a handle that still
        ' exists and has not expired. With no editable filters, the result is True even if all six
        ' handles are Nothing.
        Return True
    End Function

End Module
End Namespace
