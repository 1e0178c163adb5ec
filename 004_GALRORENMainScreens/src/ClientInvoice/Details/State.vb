' Holds an immutable snapshot of true/false conditions describing the client invoice being shown:
' whether it is being added or edited, plus flags for invoice and statement statuses. Everything
' is set once through the constructor, and every property is read-only afterwards. Several
' conditions come as explicit positive and negative pairs, such as `IsComplete`/`IsNotComplete`
' and `IsManual`/`IsNotManual`. These are stored as separate values rather than computed from one
' another.
Namespace ClientInvoice.Details
''' <summary>
''' This is a value type, so copies are independent. A default `State` created without the
''' constructor has every flag False, including both members of each positive/negative pair.
''' </summary>
Public Structure State
    ''' <summary>
    ''' `ReadOnly` auto-properties can be assigned only during construction. To change any flag,
    ''' build a new `State`.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoClientInvoiceEmail As Boolean
    Public ReadOnly Property HasNoClientInvoiceSummaryLineGridData As Boolean
    ''' <summary>
    ''' Nothing here links `IsComplete` to `IsNotComplete` (or the other pairs). The caller must
    ''' pass both members of a pair consistently.
    ''' </summary>
    Public ReadOnly Property IsComplete As Boolean
    Public ReadOnly Property IsInvoiceConfirmed As Boolean
    Public ReadOnly Property IsManual As Boolean
    Public ReadOnly Property IsNotAccrueToActivityDates As Boolean
    Public ReadOnly Property IsNotComplete As Boolean
    Public ReadOnly Property IsNotInvoiceGroup As Boolean
    Public ReadOnly Property IsNotInvoiceSent As Boolean
    Public ReadOnly Property IsNotManual As Boolean
    Public ReadOnly Property IsNotManufacturerClient As Boolean
    Public ReadOnly Property IsNotSeparate As Boolean
    Public ReadOnly Property IsNotStatementOpenQuery As Boolean
    Public ReadOnly Property IsStatementApprovalExceeded As Boolean
    Public ReadOnly Property IsStatementApprovalWarning As Boolean
    Public ReadOnly Property IsStatementCancelled As Boolean
    Public ReadOnly Property IsStatementConfirmed As Boolean
    Public ReadOnly Property IsStatementConfirmedPendingFile As Boolean
    Public ReadOnly Property IsStatementOpenQuery As Boolean
    Public ReadOnly Property IsStatementPending As Boolean
    Public ReadOnly Property IsStatementPendingMissingPrices As Boolean

    ''' <summary>
    ''' All 23 parameters are Boolean and positional, so swapping two arguments still compiles and
    ''' silently moves a flag. Calling with named arguments keeps each value attached to the right
    ''' property.
    ''' </summary>
    Public Sub New(Add As Boolean,
                   Edit As Boolean,
                   HasNoClientInvoiceEmail As Boolean,
                   HasNoClientInvoiceSummaryLineGridData As Boolean,
                   IsComplete As Boolean,
                   IsInvoiceConfirmed As Boolean,
                   IsManual As Boolean,
                   IsNotAccrueToActivityDates As Boolean,
                   IsNotComplete As Boolean,
                   IsNotInvoiceGroup As Boolean,
                   IsNotInvoiceSent As Boolean,
                   IsNotManual As Boolean,
                   IsNotManufacturerClient As Boolean,
                   IsNotSeparate As Boolean,
                   IsNotStatementOpenQuery As Boolean,
                   IsStatementApprovalExceeded As Boolean,
                   IsStatementApprovalWarning As Boolean,
                   IsStatementCancelled As Boolean,
                   IsStatementConfirmed As Boolean,
                   IsStatementConfirmedPendingFile As Boolean,
                   IsStatementOpenQuery As Boolean,
                   IsStatementPending As Boolean,
                   IsStatementPendingMissingPrices As Boolean)

        ' Each assignment writes the auto-property's hidden backing field, named with a leading
        ' underscore. Parameter names match the property names, so the underscore is what
        ' separates the field from the parameter.
        _Add = Add
        _Edit = Edit
        _HasNoClientInvoiceEmail = HasNoClientInvoiceEmail
        _HasNoClientInvoiceSummaryLineGridData = HasNoClientInvoiceSummaryLineGridData
        _IsComplete = IsComplete
        _IsInvoiceConfirmed = IsInvoiceConfirmed
        _IsManual = IsManual
        _IsNotAccrueToActivityDates = IsNotAccrueToActivityDates
        _IsNotComplete = IsNotComplete
        _IsNotInvoiceGroup = IsNotInvoiceGroup
        _IsNotInvoiceSent = IsNotInvoiceSent
        _IsNotManual = IsNotManual
        _IsNotManufacturerClient = IsNotManufacturerClient
        _IsNotSeparate = IsNotSeparate
        _IsNotStatementOpenQuery = IsNotStatementOpenQuery
        _IsStatementApprovalExceeded = IsStatementApprovalExceeded
        _IsStatementApprovalWarning = IsStatementApprovalWarning
        _IsStatementCancelled = IsStatementCancelled
        _IsStatementConfirmed = IsStatementConfirmed
        _IsStatementConfirmedPendingFile = IsStatementConfirmedPendingFile
        _IsStatementOpenQuery = IsStatementOpenQuery
        _IsStatementPending = IsStatementPending
        _IsStatementPendingMissingPrices = IsStatementPendingMissingPrices
    End Sub

End Structure
End Namespace
