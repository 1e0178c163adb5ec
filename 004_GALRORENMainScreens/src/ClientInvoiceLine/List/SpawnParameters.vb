' Carries optional values that a caller hands to the client invoice line list when opening it,
' through the ISpawnParameters interface. Each nullable property stores its value and, when given
' a non-null value, raises both interface flags, so the flags report whether any value was ever
' supplied. Nothing in the class lowers a flag again.
Namespace ClientInvoiceLine.List

  Public Class SpawnParameters
      Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region " ISPAWNABLE IMPLEMENTATION "

    ''' <summary>
    ''' Both flags start False, and only the property setters below change them. Assigning Nothing
    ''' to a property leaves the flags as they are, so setting ClientID to 5 and then to Nothing
    ''' still leaves HasSpawnCallValue True.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#Region " COMMON SPANWIN PARAMETERS "

    ''' <summary>
    ''' Backing fields default to Nothing, meaning no value was passed for that filter. They are
    ''' written only through the matching properties, which keeps the flags in step with them.
    ''' </summary>
    Private _AssetModelID As Integer? = Nothing
    Private _AssetTypeID As Integer? = Nothing
    Private _ClientID As Integer? = Nothing
    Private _ClientInvoiceID As Integer? = Nothing
    Private _ClientPriceID As Integer? = Nothing
    Private _HazardGroupID As Integer? = Nothing
    Private _HazardousBatteryConsignmentClientID As Integer? = Nothing
    Private _InvoiceLineTypeID As Integer? = Nothing
    ''' <summary>
    ''' The only date value; the other fields are nullable integer IDs.
    ''' </summary>
    Private _ProcessedDate As Date? = Nothing
    Private _SmartMeterGroupID As Integer? = Nothing

    Public Property AssetModelID() As Integer?
      Get
        Return _AssetModelID
      End Get
      Set(Value As Integer?)
        _AssetModelID = Value
        ' HasValue is tested rather than the value itself, so an ID of 0 still counts as supplied
        ' and raises the flag.
        If Value.HasValue Then Me.HasSpawnCallValue = True
        ' Every setter raises the visible-filter flag together with HasSpawnCallValue, so in this
        ' class the two flags always hold the same value.
        If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property AssetTypeID() As Integer?
      Get
        Return _AssetTypeID
      End Get
      Set(Value As Integer?)
        _AssetTypeID = Value
        If Value.HasValue Then Me.HasSpawnCallValue = True
        If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property ClientID() As Integer?
      Get
        Return _ClientID
      End Get
      Set(Value As Integer?)
        _ClientID = Value
        If Value.HasValue Then Me.HasSpawnCallValue = True
        If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property ClientInvoiceID() As Integer?
      Get
        Return _ClientInvoiceID
      End Get
      Set(Value As Integer?)
        _ClientInvoiceID = Value
        If Value.HasValue Then Me.HasSpawnCallValue = True
        If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property ClientPriceID() As Integer?
      Get
        Return _ClientPriceID
      End Get
      Set(Value As Integer?)
        _ClientPriceID = Value
        If Value.HasValue Then Me.HasSpawnCallValue = True
        If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property HazardGroupID() As Integer?
      Get
        Return _HazardGroupID
      End Get
      Set(Value As Integer?)
        _HazardGroupID = Value
        If Value.HasValue Then Me.HasSpawnCallValue = True
        If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property HazardousBatteryConsignmentClientID() As Integer?
      Get
        Return _HazardousBatteryConsignmentClientID
      End Get
      Set(Value As Integer?)
        _HazardousBatteryConsignmentClientID = Value
        If Value.HasValue Then Me.HasSpawnCallValue = True
        If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property InvoiceLineTypeID() As Integer?
      Get
        Return _InvoiceLineTypeID
      End Get
      Set(Value As Integer?)
        _InvoiceLineTypeID = Value
        If Value.HasValue Then Me.HasSpawnCallValue = True
        If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property ProcessedDate() As Date?
      Get
        Return _ProcessedDate
      End Get
      Set(Value As Date?)
        _ProcessedDate = Value
        ' Setting ProcessedDate to any date, including Date.MinValue, raises both flags the same
        ' way as the ID properties do.
        If Value.HasValue Then Me.HasSpawnCallValue = True
        If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property SmartMeterGroupID() As Integer?
      Get
        Return _SmartMeterGroupID
      End Get
      Set(Value As Integer?)
        _SmartMeterGroupID = Value
        If Value.HasValue Then Me.HasSpawnCallValue = True
        If Value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

#End Region

  End Class

End Namespace
