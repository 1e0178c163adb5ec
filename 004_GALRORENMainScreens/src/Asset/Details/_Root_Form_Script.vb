' Keeps per-grid and per-filter cache references for an asset details screen, plus the parameters
' used to open that screen from elsewhere. Each grid module stores one CacheItem and checks it
' against the matching data-layer cache and its expiry time, discarding the reference when the
' check fails. The filter-tab modules do the same for the sales order line lookup, but only when
' the filter combo box's permission type is INDIFFERENT. SpawnParameters records the requested
' asset, tab and audit-trail line, and raises its flags as values are assigned.
Imports RalnoRo.WinForms.Forms.Base
Imports System.Runtime
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace Asset.Details

#Region "SALES ORDER LINE - BY ASSET ID GRID DATA"

    ''' <summary>
    ''' Holds the cached result for the sales order line grid keyed by asset; callers are expected
    ''' to test IsValid before reusing CacheItem.
    ''' </summary>
    Module SalesOrderLine_ByAssetIDGrid_DATA
        Public Property CacheItem As Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when a reference exists, the data layer still reports that cache ID,
        ''' and the expiry time is later than now; for example, an item expiring at 10:00 checked at
        ''' 10:00 fails because the comparison is "&lt;=".
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf APSV.DataLayer.SalesOrderLine_ByAssetID.CacheExists(CacheItem.CacheItemID) = False _
            Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' Clearing the reference on a stale or missing cache means later calls fail at the
                ' Nothing check, and a caller must assign a fresh CacheItem to make it valid
                ' again.
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If

        End Function
    End Module

#End Region '//SALES ORDER LINE - BY ASSET ID GRID DATA

#Region "SALES ORDER LINE - AUDIT TRAIL GRID DATA"

    ''' <summary>
    ''' Same validation pattern as the by-asset grid, checked against the audit trail cache.
    ''' </summary>
    Module SalesOrderLine_AuditTrailGrid_DATA
        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf APSV.DataLayer.SalesOrderLine_AuditTrail.CacheExists(CacheItem.CacheItemID) = False _
            Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' "Or" evaluates both conditions, so CacheExists is consulted even when the item
                ' has already expired; either failure drops the reference.
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If

        End Function
    End Module

#End Region '//SALES ORDER LINE - AUDIT TRAIL GRID DATA

#Region "MOVEMENT GRID DATA"

    ''' <summary>
    ''' Same pattern for the movement grid, checked against the movement asset-list cache.
    ''' </summary>
    Module MovementGrid_DATA
        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf APSV.DataLayer.Movement_AssetList.CacheExists(CacheItem.CacheItemID) = False _
            Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If

        End Function
    End Module

#End Region '//MOVEMENT GRID DATA

#Region "ASSET STORAGE GRID DATA"

    ''' <summary>
    ''' Same pattern for the asset storage grid, checked against the asset storage cache.
    ''' </summary>
    Module AssetStorageGrid_DATA
        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf APSV.DataLayer.AssetStorage.CacheExists(CacheItem.CacheItemID) = False _
            Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If

        End Function
    End Module

#End Region '//ASSET STORAGE GRID DATA

#Region "SALES ORDER LINE - AUDIT TRAIL FILTER TAB DATA"

    ''' <summary>
    ''' Tracks the sales order line lookup cache behind the audit trail filter combo box.
    ''' </summary>
    Module TAB_SALESORDERLINE_AUDITTRAIL_FILTER_DATA

        'SALES ORDER LINE ID FILTER
        Public Property SalesOrderLineID_CACHEITEM As Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Checks the cache only when the combo box's current permission type is INDIFFERENT; any
        ''' other permission type skips the check entirely and the method reports valid.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            'FILTER FIELDS
            '-------------
            'SALES ORDER LINE ID
            If fields.SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.INDIFFERENT Then

                If SalesOrderLineID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf APSV.DataLayer.SalesOrderLine_SimpleList.CacheExists(SalesOrderLineID_CACHEITEM.CacheItemID) = False _
                   Or SalesOrderLineID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ' A stale lookup reference is discarded so the next call returns False until a
                    ' new one is stored.
                    SalesOrderLineID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            ' Reached either when the permission check was skipped or when the cached lookup
            ' passed both the existence and expiry tests.
            Return True

        End Function
    End Module

#End Region '//SALES ORDER LINE - AUDIT TRAIL FILTER TAB DATA

#Region "MOVEMENT FILTER TAB DATA"

    ''' <summary>
    ''' Same filter validation as the audit trail tab, keyed on the movement filter combo box.
    ''' </summary>
    Module TAB_MOVEMENT_FILTER_DATA

        'SALES ORDER LINE ID FILTER
        Public Property SalesOrderLineID_CACHEITEM As Common.DAL.Framework.CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            'FILTER FIELDS
            '-------------
            'SALES ORDER LINE ID
            If fields.Movement_SalesOrderLineIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.INDIFFERENT Then

                If SalesOrderLineID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf APSV.DataLayer.SalesOrderLine_SimpleList.CacheExists(SalesOrderLineID_CACHEITEM.CacheItemID) = False _
                   Or SalesOrderLineID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    SalesOrderLineID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            Return True

        End Function
    End Module

#End Region '//MOVEMENT FILTER TAB DATA

#Region "ASSET STORAGE FILTER TAB DATA"

    ''' <summary>
    ''' Same filter validation again, keyed on the asset storage filter combo box.
    ''' </summary>
    Module TAB_ASSETSTORAGE_FILTER_DATA

        'SALES ORDER LINE ID FILTER
        Public Property SalesOrderLineID_CACHEITEM As Common.DAL.Framework.CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            'FILTER FIELDS
            '-------------
            'SALES ORDER LINE ID
            If fields.AssetStorage_SalesOrderLineIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.INDIFFERENT Then

                If SalesOrderLineID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf APSV.DataLayer.SalesOrderLine_SimpleList.CacheExists(SalesOrderLineID_CACHEITEM.CacheItemID) = False _
                   Or SalesOrderLineID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    SalesOrderLineID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            Return True

        End Function
    End Module

#End Region '//ASSET STORAGE FILTER TAB DATA

    ''' <summary>
    ''' Carries the values used to open the screen pre-targeted; setters raise HasSpawnCallValue
    ''' whenever a meaningful value arrives, and none of them ever set it back to False.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Both flags start False and are only raised by the setters below, so once True they stay
        ''' True unless assigned directly.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


        Private _AssetID As Integer? = Nothing
        Public Property AssetID As Integer?
            Get
                Return _AssetID
            End Get
            Set(value As Integer?)

                ' Any non-null asset ID, including zero, marks the parameters as a spawn call;
                ' assigning Nothing leaves the flag unchanged.
                _AssetID = value

                'UPDATE HasSpawnCall FLAG
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If

            End Set
        End Property

        ''' <summary>
        ''' Defaults to False rather than Nothing, so the tab is explicitly not selected until set.
        ''' </summary>
        Private _IsAssetStorageTab As Boolean? = False
        Public Property IsAssetStorageTab As Boolean?
            Get
                Return _IsAssetStorageTab
            End Get
            Set(value As Boolean?)

                _IsAssetStorageTab = value

                'UPDATE HasSpawnCall FLAG
                If value.HasValue Then
                    ' Only True raises the flag; assigning False or Nothing stores the value but
                    ' leaves HasSpawnCallValue as it was, e.g. IsAssetStorageTab = False on fresh
                    ' parameters keeps it False.
                    If value = True Then
                        Me.HasSpawnCallValue = True
                    End If
                End If

            End Set
        End Property

        Private _IsMovementTab As Boolean? = False
        Public Property IsMovementTab As Boolean?
            Get
                Return _IsMovementTab
            End Get
            Set(value As Boolean?)

                _IsMovementTab = value

                'UPDATE HasSpawnCall FLAG
                If value.HasValue Then
                    ' Same rule as the asset storage tab: only an explicit True marks a spawn
                    ' call.
                    If value = True Then
                        Me.HasSpawnCallValue = True
                    End If
                End If

            End Set
        End Property

        Private _IsSalesOrderLine_AuditTrailTab As Boolean? = False
        Public Property IsSalesOrderLine_AuditTrailTab As Boolean?
            Get
                Return _IsSalesOrderLine_AuditTrailTab
            End Get
            Set(value As Boolean?)

                _IsSalesOrderLine_AuditTrailTab = value

                'UPDATE HasSpawnCall FLAG
                If value.HasValue Then
                    ' Same rule again for the audit trail tab.
                    If value = True Then
                        Me.HasSpawnCallValue = True
                    End If
                End If

            End Set
        End Property


        Private _SalesOrderLine_AuditTrail_SalesOrderLineID As Integer? = Nothing
        Public Property SalesOrderLine_AuditTrail_SalesOrderLineID As Integer?
            Get
                Return _SalesOrderLine_AuditTrail_SalesOrderLineID
            End Get
            Set(value As Integer?)

                ' Unlike the other properties, a non-null line ID raises both flags, so the audit
                ' trail filter is also treated as a spawn-driven filter.
                _SalesOrderLine_AuditTrail_SalesOrderLineID = value

                'UPDATE HasSpawnCall FLAG
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If

                'UPDATE FILTER HasSpawnCallVALUE
                If value.HasValue Then
                    Me.HasVisibleFilterSpawnCallValue = True
                End If

            End Set
        End Property

        ''' <summary>
        ''' Takes no arguments; all state comes from the field initialisers and later property
        ''' assignments.
        ''' </summary>
        Public Sub New()

        End Sub

    End Class

End Namespace
