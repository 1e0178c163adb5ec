' Carries optional starting values for the client invoice line summary list when it is opened,
' through the ISpawnParameters contract. Each property setter stores its value and, when the value
' is not Nothing, sets both HasSpawnCallValue and HasVisibleFilterSpawnCallValue to True. This
' lets a reader test two flags instead of every field. The setters only ever turn the flags on, so
' setting a property back to Nothing leaves them True.
Imports RalnoRo.WinForms.Interfaces


Namespace ClientInvoiceLine_Summary.List

  Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Both flags stay False on a fresh instance until some property receives a value. Because
    ''' their setters are public, a caller can also set or clear the flags directly, whatever the
    ''' stored values are.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property AssetTypeID As Integer?
      Get
        Return _AssetTypeID
      End Get
      Set(value As Integer?)
        _AssetTypeID = value
        ' For example, setting AssetTypeID to 5 turns both flags on; setting it to Nothing
        ' afterwards stores Nothing, but both flags stay True.
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property
    Private _AssetTypeID As Integer? = Nothing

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
    Private _ClientID As Integer? = Nothing

    Public Property ClientInvoiceID As Integer?
      Get
        Return _ClientInvoiceID
      End Get
      Set(value As Integer?)
        _ClientInvoiceID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property
    Private _ClientInvoiceID As Integer? = Nothing

    Public Property HazardousBatteryConsignmentClientID As Integer?
      Get
        Return _HazardousBatteryConsignmentClientID
      End Get
      Set(value As Integer?)
        _HazardousBatteryConsignmentClientID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property
    Private _HazardousBatteryConsignmentClientID As Integer? = Nothing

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
    Private _InvoiceLineTypeID As Integer? = Nothing

    ''' <summary>
    ''' ProcessedFromDate and ProcessedToDate are stored separately, and neither setter looks at the
    ''' other value.
    ''' </summary>
    Public Property ProcessedFromDate As Date?
      Get
        Return _ProcessedFromDate
      End Get
      Set(value As Date?)
        _ProcessedFromDate = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property
    Private _ProcessedFromDate As Date? = Nothing

    Public Property ProcessedToDate As Date?
      Get
        Return _ProcessedToDate
      End Get
      Set(value As Date?)
        _ProcessedToDate = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property
    Private _ProcessedToDate As Date? = Nothing
  End Class

End Namespace
