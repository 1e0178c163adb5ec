' Immutable value holding three Boolean flags, Add, Edit and IsNotInvoiceGroup, set once through
' its constructor.
Namespace SalesOrder_Add.Editor
Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property IsNotInvoiceGroup As Boolean


  Public sub New(Add As Boolean, Edit As Boolean, IsNotInvoiceGroup As Boolean)
    Me.Add = Add
    Me.Edit = Edit
    Me.IsNotInvoiceGroup = IsNotInvoiceGroup
  End Sub
End Structure
End Namespace
