' Holds the cached lookup data a details screen relies on, and the values another screen passes
' when opening it. Three modules keep cache items for the screen's main record, its grid and each
' filter combo box. Module members are shared, so these items outlive any single form instance.
' They are reused until an IsValid call finds them missing from the data layer's cache or past
' expiry; the stale item is then set to Nothing so the caller reloads. SpawnParameters carries
' nullable IDs from the opening code and raises flags once any of them gets a value.
Namespace SalesOrderLine_ServiceContractTransfer.Details

#Region "Screen Data Container"

    ''' <summary>
    ''' Keeps the cache item for the screen's main data; it stays set between calls until IsValid
    ''' finds it stale.
    ''' </summary>
    Module SCREENDATA
        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when an item is held, the data layer still has it under its
        ''' CacheItemID, and its expiry lies in the future. An expiry exactly equal to DateTime.Now
        ''' counts as expired because the test uses &lt;=. VB's Or does not short-circuit, so both
        ''' the existence check and the expiry comparison run every time.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID) _
                    Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                    ' Clearing the item here means the next call returns False straight from the
                    ' Nothing check without asking the data layer again.
                    CacheItem = Nothing
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

    End Module

#End Region

#Region "Grid Data Container"

    ''' <summary>
    ''' Same validation pattern as SCREENDATA, but the item is checked against the list cache used
    ''' to fill the grid.
    ''' </summary>
    Module Grid_DATA
        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheExists(CacheItem.CacheItemID) _
                    Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                    CacheItem = Nothing
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

    End Module

#End Region

#Region "Filter Panel Data Container"

    ''' <summary>
    ''' One cache item per filter combo box, each checked against the data layer list that fills
    ''' that combo.
    ''' </summary>
    Module FILTER_PANEL_DATA
        Public Property ConsignmentClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property LocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property FilterAssetStatusID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property AssetTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property AssetModelID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property ManufacturerID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property CurrentServiceContractID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property CriticalFailureCategoryID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Checks only the combos whose current permission is Visible; an item for a hidden combo
        ''' is ignored whether present, missing or expired. Checks run in a fixed order and stop at
        ''' the first failure. For example, if the client item has expired it is cleared and False
        ''' is returned before the location item is looked at, so any later stale item stays in
        ''' place until a following call. With no visible combos the function returns True.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible Then
                ' A visible combo with no cached item fails at once without touching the data
                ' layer.
                If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) _
                    Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible Then
                If LocationID_CACHEITEM Is Nothing Then Return False
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) _
                    Or LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    LocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.FilterAssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible Then
                If FilterAssetStatusID_CACHEITEM Is Nothing Then Return False
                If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.CacheExists(FilterAssetStatusID_CACHEITEM.CacheItemID) _
                    Or FilterAssetStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    FilterAssetStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible Then
                If AssetTypeID_CACHEITEM Is Nothing Then Return False
                If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) _
                    Or AssetTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible Then
                If AssetModelID_CACHEITEM Is Nothing Then Return False
                If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) _
                    Or AssetModelID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    AssetModelID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible Then
                If ManufacturerID_CACHEITEM Is Nothing Then Return False
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) _
                    Or ManufacturerID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ManufacturerID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.CurrentServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible Then
                If CurrentServiceContractID_CACHEITEM Is Nothing Then Return False
                If Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheExists(CurrentServiceContractID_CACHEITEM.CacheItemID) _
                    Or CurrentServiceContractID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    CurrentServiceContractID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.CriticalFailureCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible Then
                If CriticalFailureCategoryID_CACHEITEM Is Nothing Then Return False
                If Not GALROREN.Common.Helpers.APSV.DataLayer.FailureCategory_List.CacheExists(CriticalFailureCategoryID_CACHEITEM.CacheItemID) _
                    Or CriticalFailureCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    CriticalFailureCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when every visible combo's item exists and has not expired.
            Return True
        End Function

    End Module

#End Region

    ''' <summary>
    ''' Values handed to the screen by whoever opens it; every property starts as Nothing or False.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Both flags only ever move from False to True in the setters below; assigning Nothing to
        ''' a property afterwards does not clear them.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ConsignmentClientID As Integer? = Nothing
        ''' <summary>
        ''' Filter IDs set both flags: assigning ConsignmentClientID = 5 makes HasSpawnCallValue and
        ''' HasVisibleFilterSpawnCallValue True, while assigning Nothing leaves the flags as they
        ''' were.
        ''' </summary>
        Public Property ConsignmentClientID As Integer?
            Get
                Return Me._ConsignmentClientID
            End Get
            Set(ByVal value As Integer?)
                Me._ConsignmentClientID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
                If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _FilterAssetStatusID As Integer? = Nothing
        Public Property FilterAssetStatusID As Integer?
            Get
                Return Me._FilterAssetStatusID
            End Get
            Set(ByVal value As Integer?)
                Me._FilterAssetStatusID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
                If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _LocationID As Integer? = Nothing
        Public Property LocationID As Integer?
            Get
                Return Me._LocationID
            End Get
            Set(ByVal value As Integer?)
                Me._LocationID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
                If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _SalesOrderID As Integer? = Nothing
        ''' <summary>
        ''' Unlike the filter IDs, SalesOrderID sets only HasSpawnCallValue, so passing just a sales
        ''' order leaves HasVisibleFilterSpawnCallValue False.
        ''' </summary>
        Public Property SalesOrderID As Integer?
            Get
                Return Me._SalesOrderID
            End Get
            Set(ByVal value As Integer?)
                Me._SalesOrderID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
