' Immutable value recording whether the grid has no data, fixed at construction.
Imports RalnoRo.WinForms.Base

Namespace ClientInvoiceLine_Summary.List
Public Structure State

  Public ReadOnly Property HasNoGridData As Boolean

  Public Sub New(ByVal HasNoGridData As Boolean)
    Me.HasNoGridData = HasNoGridData
  End Sub

End Structure
End Namespace
