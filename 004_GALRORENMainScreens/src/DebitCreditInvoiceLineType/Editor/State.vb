' Immutable snapshot of the editor mode (add or edit) and whether the chosen invoice type is not a
' credit.
Namespace DebitCreditInvoiceLineType.Editor
Public Structure State
  Public ReadOnly Property Add As Boolean

  Public ReadOnly Property Edit As Boolean

  Public ReadOnly Property InvoiceTypeID_IsNotCredit As Boolean


  Public Sub New(ByVal Add As Boolean, Edit As Boolean, InvoiceTypeID_IsNotCredit As Boolean)
    _Add = Add
    _Edit = Edit
    _InvoiceTypeID_IsNotCredit = InvoiceTypeID_IsNotCredit
  End Sub
End Structure
End Namespace
