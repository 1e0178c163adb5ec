' Holds optional identifiers and switches handed to a dispatch order details view, and records
' whether any of them were supplied. Each setter stores its value first and then, if the value
' counts as supplied, raises HasSpawnCallValue. The two sales order line asset setters also raise
' HasVisibleFilterSpawnCallValue. The setters only ever set these flags to True, so a flag stays
' True after its value is cleared back to Nothing unless a caller resets it directly.
Option Explicit On
Option Infer Off
Option Strict On


Imports GALROREN.Common.Model.View
Imports RalnoRo.WinForms.Interfaces


Namespace DispatchOrder.Details
Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Both flags start False and are raised only by the setters below; they stay publicly
    ''' settable, so a caller can still reset them.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ConsignmentClientID As Integer?
    ''' <summary>
    ''' Any non-null value, including 0, counts as supplied, so setting ConsignmentClientID to 0
    ''' still raises HasSpawnCallValue.
    ''' </summary>
    Public Property ConsignmentClientID As Integer?
        Get
            Return _ConsignmentClientID
        End Get
        Set(ByVal value As Integer?)
            _ConsignmentClientID = value
            ' Exit Property skips the flag update, so assigning Nothing clears the stored value
            ' but never lowers or raises the flag.
            If value Is Nothing Then Exit Property
            HasSpawnCallValue = True
        End Set
    End Property

    Private _DispatchOrderID As Integer?
    Public Property DispatchOrderID As Integer?
        Get
            Return _DispatchOrderID
        End Get
        Set(ByVal value As Integer?)
            _DispatchOrderID = value
            If value Is Nothing Then Exit Property
            HasSpawnCallValue = True
        End Set
    End Property

    Private _DispatchToClientID As Integer?
    Public Property DispatchToClientID As Integer?
        Get
            Return _DispatchToClientID
        End Get
        Set(ByVal value As Integer?)
            _DispatchToClientID = value
            If value Is Nothing Then Exit Property
            HasSpawnCallValue = True
        End Set
    End Property

    ''' <summary>
    ''' The field starts at False rather than Nothing, so the getter returns False until a value is
    ''' assigned.
    ''' </summary>
    Private _IsRepatriation As Boolean? = False
    Public Property IsRepatriation As Boolean?
        Get
            Return _IsRepatriation
        End Get
        Set(ByVal value As Boolean?)
            _IsRepatriation = value
            If value Is Nothing Then Exit Property
            ' Only True counts as supplied. False and Nothing are stored without touching the
            ' flag, so setting True and then False leaves HasSpawnCallValue True.
            If value = True Then HasSpawnCallValue = True
        End Set
    End Property

    Private _IsSalesOrderLineTab As Boolean? = False
    Public Property IsSalesOrderLineTab As Boolean?
        Get
            Return _IsSalesOrderLineTab
        End Get
        Set(ByVal value As Boolean?)
            _IsSalesOrderLineTab = value
            If value Is Nothing Then Exit Property
            If value = True Then HasSpawnCallValue = True
        End Set
    End Property

    Private _IsStockLocation_DispatchPalletTab As Boolean? = False
    Public Property IsStockLocation_DispatchPalletTab As Boolean?
        Get
            Return _IsStockLocation_DispatchPalletTab
        End Get
        Set(ByVal value As Boolean?)
            _IsStockLocation_DispatchPalletTab = value
            If value Is Nothing Then Exit Property
            If value = True Then HasSpawnCallValue = True
        End Set
    End Property


    Private _OwnerClientID As Integer?
    Public Property OwnerClientID As Integer?
        Get
            Return _OwnerClientID
        End Get
        Set(ByVal value As Integer?)
            _OwnerClientID = value
            If value Is Nothing Then Exit Property
            HasSpawnCallValue = True
        End Set
    End Property

    ''' <summary>
    ''' Setting this or SalesOrderLine_AssetTypeID to any non-null value raises both flags. These
    ''' two are the only setters that touch HasVisibleFilterSpawnCallValue.
    ''' </summary>
    Private _SalesOrderLine_AssetModelID As Integer?
    Public Property SalesOrderLine_AssetModelID As Integer?
        Get
            Return _SalesOrderLine_AssetModelID
        End Get
        Set(ByVal value As Integer?)
            _SalesOrderLine_AssetModelID = value
            If value Is Nothing Then Exit Property
            HasSpawnCallValue = True
            HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _SalesOrderLine_AssetTypeID As Integer?
    Public Property SalesOrderLine_AssetTypeID As Integer?
        Get
            Return _SalesOrderLine_AssetTypeID
        End Get
        Set(ByVal value As Integer?)
            _SalesOrderLine_AssetTypeID = value
            If value Is Nothing Then Exit Property
            HasSpawnCallValue = True
            HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

End Class

End Namespace
