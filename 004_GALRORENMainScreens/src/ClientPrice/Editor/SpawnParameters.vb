' Carries optional IDs that a caller hands to the client price editor. Each ID setter stores the
' value and, when the value is not Nothing, raises HasSpawnCallValue, so the flag shows that at
' least one ID was supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace ClientPrice.Editor

Public Class SpawnParameters : Implements ISpawnParameters

    ''' <summary>
    ''' This flag is only ever switched to True here, and assigning Nothing to an ID never resets
    ''' it. For example, setting ClientID = 12 and then ClientID = Nothing leaves the flag True with
    ''' no ID held.
    ''' </summary>
    Public Property HasSpawnCallValue() As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No setter in this class changes this flag, so it stays False unless a caller sets it
    ''' directly.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue() As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _AssetModelID As System.Nullable(Of Integer)
    Public Property AssetModelID() As System.Nullable(Of Integer)
        Get
            Return _AssetModelID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            ' The value is stored before the flag is checked, and every ID property repeats this
            ' pattern, so a new ID property needs the same HasValue line to affect the flag.
            _AssetModelID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set

    End Property
    Private _AssetTypeID As System.Nullable(Of Integer)
    Public Property AssetTypeID() As System.Nullable(Of Integer)
        Get
            Return _AssetTypeID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _AssetTypeID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set

    End Property
    Private _ClientID As System.Nullable(Of Integer)
    Public Property ClientID() As System.Nullable(Of Integer)
        Get
            Return _ClientID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _ClientID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set

    End Property
    Private _ClientPriceID As System.Nullable(Of Integer)
    Public Property ClientPriceID() As System.Nullable(Of Integer)
        Get
            Return _ClientPriceID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _ClientPriceID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set

    End Property
    Private _HazardGroupID As System.Nullable(Of Integer)
    Public Property HazardGroupID() As System.Nullable(Of Integer)
        Get
            Return _HazardGroupID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _HazardGroupID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set

    End Property
    Private _InvoiceLineTypeID As System.Nullable(Of Integer)
    Public Property InvoiceLineTypeID() As System.Nullable(Of Integer)
        Get
            Return _InvoiceLineTypeID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _InvoiceLineTypeID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set

    End Property
    Private _SmartMeterGroupID As System.Nullable(Of Integer)
    Public Property SmartMeterGroupID() As System.Nullable(Of Integer)
        Get
            Return _SmartMeterGroupID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _SmartMeterGroupID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set

    End Property


End Class
End Namespace
