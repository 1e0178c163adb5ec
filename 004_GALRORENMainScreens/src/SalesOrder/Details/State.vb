' Holds a fixed set of yes/no flags about a sales order's details. The flags are built once
' through a single constructor and read afterwards through read-only properties. Nothing in the
' structure computes a flag; every value is exactly what the caller passed, in the constructor's
' parameter order. It is a value type with no setters, so a copy taken by assignment or by passing
' keeps its own flags and cannot change later. A new State must be constructed whenever any flag
' needs a different value.
Namespace SalesOrder.Details

  ''' <summary>
  ''' Because State is a Structure, it also has an implicit parameterless form: New State() or
  ''' Nothing yields every property False, including both members of pairs such as IsCheckedIn and
  ''' IsNotCheckedIn.
  ''' </summary>
  Public Structure State

    ''' <summary>
    ''' Each property is a read-only auto-property whose hidden backing field is the property name
    ''' with a leading underscore, and the constructor writes that field directly.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public ReadOnly Property HasMissingRepatriationNotification As Boolean
    Public ReadOnly Property HasNoDisposal As Boolean
    Public ReadOnly Property HasNoRepatriation As Boolean

    ''' <summary>
    ''' Positive and negative forms are separate stored flags, for example
    ''' HasNoSalesOrderTransferLine here and HasSalesOrderTransferLine below. The structure does not
    ''' check that one is the inverse of the other, so they agree only if the caller passes them
    ''' that way.
    ''' </summary>
    Public ReadOnly Property HasNoSalesOrderLine As Boolean
    Public ReadOnly Property HasNoSalesOrderLineImport As Boolean
    Public ReadOnly Property HasNoSalesOrderLoadID As Boolean
    Public ReadOnly Property HasNoSalesOrderTransferLine As Boolean
    Public ReadOnly Property HasNoSalesOrderTransferLineGridData As Boolean
    Public ReadOnly Property HasNoSalesOrderTransferLineImport As Boolean
    Public ReadOnly Property HasNoTriageRefurbishment As Boolean

    Public ReadOnly Property HasSalesOrderLineImport As Boolean
    Public ReadOnly Property HasSalesOrderTransferLine As Boolean
    Public ReadOnly Property HasSalesOrderTransferLineImport As Boolean

    ''' <summary>
    ''' Combined flags such as IsConfirmedAndIsNotByBox are plain stored values as well. They are
    ''' not derived from SalesOrderStatusID_Confirmed or any other member, so they stay consistent
    ''' only if the caller computes them consistently.
    ''' </summary>
    Public ReadOnly Property IsCheckedIn As Boolean
    Public ReadOnly Property IsConfirmedAndIsNotByBox As Boolean
    Public ReadOnly Property IsIncomingAndNotIsByBox As Boolean
    Public ReadOnly Property IsInvalidServiceContractTransfer As Boolean
    Public ReadOnly Property IsNotChargeable As Boolean
    Public ReadOnly Property IsNotCheckedIn As Boolean
    Public ReadOnly Property IsNotConsignmentClientOwner As Boolean
    Public ReadOnly Property IsNotIncoming As Boolean
    Public ReadOnly Property IsNotInvoiceGroup As Boolean
    Public ReadOnly Property IsNotNonConforming As Boolean
    Public ReadOnly Property IsNotTransfer As Boolean

    Public ReadOnly Property IsOpenTransfer As Boolean

    Public ReadOnly Property IsQuarantineTransferAdd As Boolean
    Public ReadOnly Property IsQuarantineTransferRemove As Boolean

    Public ReadOnly Property IsRepatriationTransfer As Boolean
    Public ReadOnly Property IsTHN As Boolean
    Public ReadOnly Property IsTransfer As Boolean
    ''' <summary>
    ''' This flag is stored as given and is not evaluated from IsTransfer and
    ''' HasNoSalesOrderTransferLine; setting those two does not change it.
    ''' </summary>
    Public ReadOnly Property IsTransferAndHasNoSalesOrderTransferLine As Boolean

    ''' <summary>
    ''' The status flags are independent Booleans rather than one status value. Nothing limits how
    ''' many of them are True at once, so a caller may set none, one or several.
    ''' </summary>
    Public ReadOnly Property SalesOrderStatusID_Cancelled As Boolean
    Public ReadOnly Property SalesOrderStatusID_CheckInCompleteOrTransferred As Boolean
    Public ReadOnly Property SalesOrderStatusID_CheckInPartial As Boolean
    Public ReadOnly Property SalesOrderStatusID_CheckInPending As Boolean
    Public ReadOnly Property SalesOrderStatusID_Confirmed As Boolean
    Public ReadOnly Property SalesOrderStatusID_Delivered As Boolean
    Public ReadOnly Property SalesOrderStatusID_DeliveredAndIsByBox As Boolean
    Public ReadOnly Property SalesOrderStatusID_FullyInvoiced As Boolean
    Public ReadOnly Property SalesOrderStatusID_Open As Boolean
    Public ReadOnly Property SalesOrderStatusID_OrderComplete As Boolean
    Public ReadOnly Property SalesOrderStatusID_Processed As Boolean
    Public ReadOnly Property SalesOrderStatusID_Scheduled As Boolean

    ''' <summary>
    ''' Takes all 45 flags in the same order as the property declarations. Every parameter is
    ''' Boolean, so swapping two positional arguments still compiles and silently puts each value on
    ''' the wrong property. Named arguments in the call, such as Add:=True, keep the mapping
    ''' visible.
    ''' </summary>
    Public Sub New(Add As Boolean,
                   Edit As Boolean,
                   HasMissingRepatriationNotification As Boolean,
                   HasNoDisposal As Boolean,
                   HasNoRepatriation As Boolean,
                   HasNoSalesOrderLine As Boolean,
                   HasNoSalesOrderLineImport As Boolean,
                   HasNoSalesOrderLoadID As Boolean,
                   HasNoSalesOrderTransferLine As Boolean,
                   HasNoSalesOrderTransferLineGridData As Boolean,
                   HasNoSalesOrderTransferLineImport As Boolean,
                   HasNoTriageRefurbishment As Boolean,
                   HasSalesOrderLineImport As Boolean,
                   HasSalesOrderTransferLine As Boolean,
                   HasSalesOrderTransferLineImport As Boolean,
                   IsCheckedIn As Boolean,
                   IsConfirmedAndIsNotByBox As Boolean,
                   IsIncomingAndNotIsByBox As Boolean,
                   IsInvalidServiceContractTransfer As Boolean,
                   IsNotChargeable As Boolean,
                   IsNotCheckedIn As Boolean,
                   IsNotConsignmentClientOwner As Boolean,
                   IsNotIncoming As Boolean,
                   IsNotInvoiceGroup As Boolean,
                   IsNotNonConforming As Boolean,
                   IsNotTransfer As Boolean,
                   IsOpenTransfer As Boolean,
                   IsQuarantineTransferAdd As Boolean,
                   IsQuarantineTransferRemove As Boolean,
                   IsRepatriationTransfer As Boolean,
                   IsTHN As Boolean,
                   IsTransfer As Boolean,
                   IsTransferAndHasNoSalesOrderTransferLine As Boolean,
                   SalesOrderStatusID_Cancelled As Boolean,
                   SalesOrderStatusID_CheckInCompleteOrTransferred As Boolean,
                   SalesOrderStatusID_CheckInPartial As Boolean,
                   SalesOrderStatusID_CheckInPending As Boolean,
                   SalesOrderStatusID_Confirmed As Boolean,
                   SalesOrderStatusID_Delivered As Boolean,
                   SalesOrderStatusID_DeliveredAndIsByBox As Boolean,
                   SalesOrderStatusID_FullyInvoiced As Boolean,
                   SalesOrderStatusID_Open As Boolean,
                   SalesOrderStatusID_OrderComplete As Boolean,
                   SalesOrderStatusID_Processed As Boolean,
                   SalesOrderStatusID_Scheduled As Boolean)
      ' Each parameter has the same name as its property, and Visual Basic names are
      ' case-insensitive, so inside this constructor the bare name means the parameter. Assigning
      ' to the underscore-prefixed backing field is what stores the value on the property.
      _Add = Add
      _Edit = Edit
      _HasMissingRepatriationNotification = HasMissingRepatriationNotification
      _HasNoDisposal = HasNoDisposal
      _HasNoRepatriation = HasNoRepatriation
      _HasNoSalesOrderLine = HasNoSalesOrderLine
      _HasNoSalesOrderLineImport = HasNoSalesOrderLineImport
      _HasNoSalesOrderLoadID = HasNoSalesOrderLoadID
      _HasNoSalesOrderTransferLine = HasNoSalesOrderTransferLine
      _HasNoSalesOrderTransferLineGridData = HasNoSalesOrderTransferLineGridData
      _HasNoSalesOrderTransferLineImport = HasNoSalesOrderTransferLineImport
      _HasNoTriageRefurbishment = HasNoTriageRefurbishment
      _HasSalesOrderLineImport = HasSalesOrderLineImport
      _HasSalesOrderTransferLine = HasSalesOrderTransferLine
      _HasSalesOrderTransferLineImport = HasSalesOrderTransferLineImport
      _IsCheckedIn = IsCheckedIn
      _IsConfirmedAndIsNotByBox = IsConfirmedAndIsNotByBox
      _IsIncomingAndNotIsByBox = IsIncomingAndNotIsByBox
      _IsInvalidServiceContractTransfer = IsInvalidServiceContractTransfer
      _IsNotChargeable = IsNotChargeable
      _IsNotCheckedIn = IsNotCheckedIn
      _IsNotConsignmentClientOwner = IsNotConsignmentClientOwner
      _IsNotIncoming = IsNotIncoming
      _IsNotInvoiceGroup = IsNotInvoiceGroup
      _IsNotNonConforming = IsNotNonConforming
      _IsNotTransfer = IsNotTransfer
      _IsOpenTransfer = IsOpenTransfer
      _IsQuarantineTransferAdd = IsQuarantineTransferAdd
      _IsQuarantineTransferRemove = IsQuarantineTransferRemove
      _IsRepatriationTransfer = IsRepatriationTransfer
      _IsTHN = IsTHN
      _IsTransfer = IsTransfer
      _IsTransferAndHasNoSalesOrderTransferLine = IsTransferAndHasNoSalesOrderTransferLine
      ' Adding a flag needs three matching edits: the property declaration, a constructor
      ' parameter and an assignment here. If the assignment is missed, the property keeps its
      ' default False and the compiler raises no error.
      _SalesOrderStatusID_Cancelled = SalesOrderStatusID_Cancelled
      _SalesOrderStatusID_CheckInCompleteOrTransferred = SalesOrderStatusID_CheckInCompleteOrTransferred
      _SalesOrderStatusID_CheckInPartial = SalesOrderStatusID_CheckInPartial
      _SalesOrderStatusID_CheckInPending = SalesOrderStatusID_CheckInPending
      _SalesOrderStatusID_Confirmed = SalesOrderStatusID_Confirmed
      _SalesOrderStatusID_Delivered = SalesOrderStatusID_Delivered
      _SalesOrderStatusID_DeliveredAndIsByBox = SalesOrderStatusID_DeliveredAndIsByBox
      _SalesOrderStatusID_FullyInvoiced = SalesOrderStatusID_FullyInvoiced
      _SalesOrderStatusID_Open = SalesOrderStatusID_Open
      _SalesOrderStatusID_OrderComplete = SalesOrderStatusID_OrderComplete
      _SalesOrderStatusID_Processed = SalesOrderStatusID_Processed
      ' The order of these assignments has no effect, since each one writes a different field from
      ' its own parameter.
      _SalesOrderStatusID_Scheduled = SalesOrderStatusID_Scheduled
    End Sub

  End Structure

End Namespace
