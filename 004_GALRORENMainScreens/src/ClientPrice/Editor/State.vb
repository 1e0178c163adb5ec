' Bundles six Boolean flags into one immutable value: the constructor sets every field once and
' the read-only properties only return them, so a State can be copied and passed around without
' any holder changing it.
Namespace ClientPrice.Editor

''' <summary>
''' Being a Structure, a State declared without calling the constructor has all six flags False.
''' </summary>
Public Structure State


#Region "VARIABLE DECLARATIONS"
    ''' <summary>
    ''' No setters exist, so these fields change only through the constructor.
    ''' </summary>
    Private _Add As Boolean
    Private _Edit As Boolean
    Private _HasNoAssetTypeID As Boolean
    Private _HasNoSmartMeterGroup As Boolean
    Private _InvoiceLineTypeID_IsCapsReplaced As Boolean
    Private _InvoiceLineTypeID_IsNotPriceByAssetType As Boolean


#End Region

#Region "Constructors"

    ''' <summary>
    ''' Arguments map one to one, in order, onto the fields; all are Boolean, so two swapped
    ''' arguments at a call site still compile, and callers must keep this order.
    ''' </summary>
    Public Sub New(Add As Boolean,
                   Edit As Boolean,
                   HasNoAssetTypeID As Boolean,
                   HasNoSmartMeterGroup As Boolean,
                   InvoiceLineTypeID_IsCapsReplaced As Boolean,
                   InvoiceLineTypeID_IsNotPriceByAssetType As Boolean)

        _Add = Add
        _Edit = Edit
        _HasNoAssetTypeID = HasNoAssetTypeID
        _HasNoSmartMeterGroup = HasNoSmartMeterGroup
        _InvoiceLineTypeID_IsCapsReplaced = InvoiceLineTypeID_IsCapsReplaced
        _InvoiceLineTypeID_IsNotPriceByAssetType = InvoiceLineTypeID_IsNotPriceByAssetType

    End Sub

#End Region

#Region "PROPERTY DECLARATIONS"


    Public ReadOnly Property Add As Boolean
        Get
            Return _Add
        End Get
    End Property


    Public ReadOnly Property Edit As Boolean
        Get
            Return _Edit
        End Get
    End Property


    Public ReadOnly Property HasNoAssetTypeID As Boolean
        Get
            Return _HasNoAssetTypeID
        End Get
    End Property


    Public ReadOnly Property HasNoSmartMeterGroup As Boolean
        Get
            Return _HasNoSmartMeterGroup
        End Get
    End Property


    Public ReadOnly Property InvoiceLineTypeID_IsCapsReplaced As Boolean
        Get
            Return _InvoiceLineTypeID_IsCapsReplaced
        End Get
    End Property


    Public ReadOnly Property InvoiceLineTypeID_IsNotPriceByAssetType As Boolean
        Get
            Return _InvoiceLineTypeID_IsNotPriceByAssetType
        End Get
    End Property

#End Region
End Structure
End Namespace
