Namespace ClientPrice.List
Module FILTER_PANEL_DATA
#Region "Caching"
    'Client_SimpleList()
    Public Property ClientID_CACHEITEM As Common.DAL.Framework.CacheItem
    'InvoiceLineType_SimpleList()
    Public Property InvoiceLineTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
    'AssetType_SimpleList()
    Public Property AssetTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
    'SmartMeterGroup()
    Public Property SmartMeterGroupID_CACHEITEM As Common.DAL.Framework.CacheItem
    'HazardGroup()
    Public Property HazardGroupID_CACHEITEM As Common.DAL.Framework.CacheItem
    'AssetModel_SimpleList()
    Public Property AssetModelID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Function IsValid(ByVal fields As Fields) As Boolean
        If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            If ClientID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientID_CACHEITEM = Nothing
                Return False
            End If

        End If
        If fields.InvoiceLineTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            If InvoiceLineTypeID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.APSV.DataLayer.InvoiceLineType_SimpleList.CacheExists(InvoiceLineTypeID_CACHEITEM.CacheItemID) Or InvoiceLineTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                InvoiceLineTypeID_CACHEITEM = Nothing
                Return False
            End If

        End If
        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            If AssetTypeID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If

        End If
        If fields.SmartMeterGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            If SmartMeterGroupID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.APSV.DataLayer.SmartMeterGroup.CacheExists(SmartMeterGroupID_CACHEITEM.CacheItemID) Or SmartMeterGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                SmartMeterGroupID_CACHEITEM = Nothing
                Return False
            End If

        End If
        If fields.HazardGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            If HazardGroupID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.APSV.DataLayer.HazardGroup.CacheExists(HazardGroupID_CACHEITEM.CacheItemID) Or HazardGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                HazardGroupID_CACHEITEM = Nothing
                Return False
            End If

        End If
        If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            If AssetModelID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If

        End If
        Return True
    End Function
#End Region
End Module
End Namespace
