' Collects optional ID values under ISpawnParameters, together with two flags that report which
' kinds of value were supplied. Each ID setter stores its value and, when the value is non-null,
' raises HasSpawnCallValue. Every ID except ClientPriceID also raises
' HasVisibleFilterSpawnCallValue. Neither flag is ever lowered here, so the flags describe every
' value assigned so far, not just the current ones.
Imports RalnoRo.WinForms.Interfaces

Namespace ClientPrice.Details
Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' This becomes True once any ID receives a value. For example, setting ClientID = 5 and then
    ''' ClientID = Nothing still leaves it True.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' ClientPriceID does not raise this flag. An instance given only ClientPriceID therefore has
    ''' HasSpawnCallValue True but this flag False.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _AssetModelID As Integer? = Nothing
    Public Property AssetModelID As Integer?
        Get
            Return _AssetModelID
        End Get
        Set(value As Integer?)
            _AssetModelID = value
            ' HasValue guards both flags, so assigning Nothing neither raises nor lowers them.
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _AssetTypeID As Integer? = Nothing
    Public Property AssetTypeID As Integer?
        Get
            Return _AssetTypeID
        End Get
        Set(value As Integer?)
            _AssetTypeID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _ClientPriceID As Integer? = Nothing
    Public Property ClientPriceID As Integer?
        Get
            Return _ClientPriceID
        End Get
        Set(value As Integer?)
            _ClientPriceID = value
            ' Unlike the filter IDs, this setter raises only HasSpawnCallValue.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _HazardGroupID As Integer? = Nothing
    Public Property HazardGroupID As Integer?
        Get
            Return _HazardGroupID
        End Get
        Set(value As Integer?)
            _HazardGroupID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _InvoiceLineTypeID As Integer? = Nothing
    Public Property InvoiceLineTypeID As Integer?
        Get
            Return _InvoiceLineTypeID
        End Get
        Set(value As Integer?)
            _InvoiceLineTypeID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    Private _SmartMeterGroupID As Integer? = Nothing
    Public Property SmartMeterGroupID As Integer?
        Get
            Return _SmartMeterGroupID
        End Get
        Set(value As Integer?)
            _SmartMeterGroupID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
