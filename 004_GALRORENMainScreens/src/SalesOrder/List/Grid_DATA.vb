' Keeps module-level cache handles for the sales order list grid and its filter panel, and decides
' whether each handle can still be reused. A handle passes when three things hold: it is set, the
' matching data layer helper still reports its CacheItemID as cached, and its ExpiryDateTime is
' still in the future. A handle that fails is set to Nothing, so later calls treat it as absent.
' Filter handles are checked only for combo boxes whose current permission type is VALUES.
' SpawnParameters carries optional invoice-group and client IDs, and raises its two flags once
' either ID receives a value.
Imports System.Collections.Generic
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Dialogs
Imports RalnoRo.WinForms.Controls.Grid
Imports RalnoRo.WinForms.Controls.Calendar
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Forms


Namespace SalesOrder.List
''' <summary>
''' Module members are shared, so this single CacheItem is held for the whole process rather than
''' per form instance.
''' </summary>
Module Grid_DATA
#Region "Code"
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns True only when the handle is set, still cached by SalesOrder_List and not yet
    ''' expired. For example, an item expiring at 10:00 and checked at exactly 10:00 fails, because
    ''' an equal time counts as expired.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' Or does not short-circuit, so CacheExists is still queried even when the expiry test
        ' alone would fail.
        If Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the handle here makes the next call fail at once on the Nothing check,
            ' without asking the data layer again.
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

#End Region

End Module

Module FILTER_PANEL_DATA

#Region "json cache properties"
    ''' <summary>
    ''' Each handle belongs to one filter combo box. It is validated against the data layer helper
    ''' for that combo box's list.
    ''' </summary>
    Public Property FilterSalesOrderStatusID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ConsignmentClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property OriginatorClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property LocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property SalesOrderTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ClientInvoiceGroupTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ClientInvoiceGroupID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
#End Region

#Region "code"
    ''' <summary>
    ''' Walks the combo boxes in a fixed order and returns False at the first handle that is
    ''' missing, no longer cached or expired. Handles after that point are not examined, so a stale
    ''' later handle stays set until a later call reaches it. A combo box whose permission type is
    ''' not VALUES is skipped, so its handle may be Nothing without changing the result.
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean
        If fields.FilterSalesOrderStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VALUES Then
            If FilterSalesOrderStatusID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.SalesOrderStatus.CacheExists(FilterSalesOrderStatusID_CACHEITEM.CacheItemID) = False Or FilterSalesOrderStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                FilterSalesOrderStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VALUES Then
            If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
            ' Both client combo boxes validate against Client_SimpleList, but each keeps its own
            ' handle and is cleared independently.
            If Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.OriginatorClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VALUES Then
            If OriginatorClientID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(OriginatorClientID_CACHEITEM.CacheItemID) = False Or OriginatorClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                OriginatorClientID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VALUES Then
            If LocationID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) = False Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.SalesOrderTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VALUES Then
            If SalesOrderTypeID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.SalesOrderType.CacheExists(SalesOrderTypeID_CACHEITEM.CacheItemID) = False Or SalesOrderTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                SalesOrderTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VALUES Then
            If ClientInvoiceGroupTypeID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.ClientInvoiceGroupType.CacheExists(ClientInvoiceGroupTypeID_CACHEITEM.CacheItemID) = False Or ClientInvoiceGroupTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientInvoiceGroupTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VALUES Then
            If ClientInvoiceGroupID_CACHEITEM Is Nothing Then Return False
            If Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheExists(ClientInvoiceGroupID_CACHEITEM.CacheItemID) = False Or ClientInvoiceGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientInvoiceGroupID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function


#End Region

End Module

''' <summary>
''' The two flags start False and switch to True once either ID property is given a non-null value.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters


#Region "spawnevents"

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#Region "code"

    Private _ClientInvoiceGroupID As System.Nullable(Of Integer) = Nothing
    Public Property ClientInvoiceGroupID As System.Nullable(Of Integer)
        Get
            Return _ClientInvoiceGroupID
        End Get
        Set(value As System.Nullable(Of Integer))
            _ClientInvoiceGroupID = value
            ' Only a non-null assignment sets the flags. Assigning Nothing later clears the ID but
            ' leaves both flags True; for example, setting 5 and then Nothing keeps
            ' HasSpawnCallValue True.
            If value Is Nothing = False Then HasSpawnCallValue = True
            If value Is Nothing = False Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _ConsignmentClientID As System.Nullable(Of Integer) = Nothing
    Public Property ConsignmentClientID As System.Nullable(Of Integer)
        Get
            Return _ConsignmentClientID
        End Get
        Set(value As System.Nullable(Of Integer))
            _ConsignmentClientID = value
            ' Behaves the same as ClientInvoiceGroupID, so a value in either ID is enough to mark
            ' both flags.
            If value Is Nothing = False Then HasSpawnCallValue = True
            If value Is Nothing = False Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property
#End Region

End Class
End Namespace
