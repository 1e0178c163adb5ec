' Decides whether the filter panel's cached lookup lists can still be reused, holding one shared
' cache handle per filter combo box in module-level properties. IsValid walks the filters in a
' fixed order. For each combo whose current permission is View, it requires that the handle is
' set, that the matching data-layer list still reports that cache ID, and that the handle has not
' expired. The first failure discards only that handle and returns False, so handles further down
' the list are left untouched until a later call.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Common
Imports RalnoRo.WinForms.Controls.Framework

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Enumerations.APSV
Imports RalnoRo.Reporting
Imports GALROREN.Common.Classes
Imports GALROREN.Common.DAL.Objects
Imports GALROREN.Common.DAL.Framework

Namespace ServiceContractAssignment.Details

Module FILTER_PANEL_DATA
#Region "Public Properties"
    ''' <summary>
    ''' These handles are shared across the whole application because they live in a module, so
    ''' whatever code fills them and every caller of IsValid see the same values.
    ''' </summary>
    Public Property ClientID_CACHEITEM As CacheItem
    Public Property AssetTypeID_CACHEITEM As CacheItem
    Public Property ServiceContractID_CACHEITEM As CacheItem
    Public Property AssetModelID_CACHEITEM As CacheItem
    Public Property ModelGroupID_CACHEITEM As CacheItem
    Public Property ManufacturerID_CACHEITEM As CacheItem

#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Filters whose permission type is anything other than View are skipped, so a panel with no
    ''' View-permitted combos returns True even when every handle is Nothing.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        'Client_SimpleList
        If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If ClientID_CACHEITEM Is Nothing Then Return False
            ' Or evaluates both operands, so the expiry is read even when the cache is gone.
            ' Compare <= 0 treats an expiry equal to now as stale: an expiry of 10:00:00 checked
            ' at 10:00:00 fails.
            If Not APSV.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) _
                Or DateTime.Compare(ClientID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                ' Clearing the handle makes the next call fail at the Nothing check until a fresh
                ' handle is assigned.
                ClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        'AssetType_SimpleList
        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If AssetTypeID_CACHEITEM Is Nothing Then Return False
            If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) _
                Or DateTime.Compare(AssetTypeID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        'ServiceContract_SimpleList
        If fields.ServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If ServiceContractID_CACHEITEM Is Nothing Then Return False
            If Not APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) _
                Or DateTime.Compare(ServiceContractID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                ServiceContractID_CACHEITEM = Nothing
                Return False
            End If
        End If

        'AssetModel_ByServiceContract
        If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If AssetModelID_CACHEITEM Is Nothing Then Return False
            If Not APSV.DataLayer.AssetModel_ByServiceContract.CacheExists(AssetModelID_CACHEITEM.CacheItemID) _
                Or DateTime.Compare(AssetModelID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If
        End If

        'ModelGroup
        If fields.ModelGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If ModelGroupID_CACHEITEM Is Nothing Then Return False
            If Not APSV.DataLayer.ModelGroup.CacheExists(ModelGroupID_CACHEITEM.CacheItemID) _
                Or DateTime.Compare(ModelGroupID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                ModelGroupID_CACHEITEM = Nothing
                Return False
            End If
        End If

        'Manufacturer_InclUnknown
        If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If ManufacturerID_CACHEITEM Is Nothing Then Return False
            If Not APSV.DataLayer.Manufacturer_InclUnknown.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) _
                Or DateTime.Compare(ManufacturerID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                ManufacturerID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Reached only when every View-permitted filter has passed all three checks.
        Return True

    End Function
#End Region

End Module
End Namespace
