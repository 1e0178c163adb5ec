' Bundles four read-only Boolean flags, Add, Edit, HasDebitOrCreditLine and IsClosed, which are
' set only through the constructor and cannot be changed afterwards.
Namespace ClientInvoiceQuery.Editor
Public Structure State

    Public ReadOnly Property [Add] As Boolean
    Public ReadOnly Property [Edit] As Boolean
    Public ReadOnly Property [HasDebitOrCreditLine] As Boolean
    Public ReadOnly Property [IsClosed] As Boolean

    Sub New([Add] As Boolean, [Edit] As Boolean, [HasDebitOrCreditLine] As Boolean, [IsClosed] As Boolean)
        Me.[Add] = [Add]
        Me.[Edit] = [Edit]
        Me.[HasDebitOrCreditLine] = [HasDebitOrCreditLine]
        Me.[IsClosed] = [IsClosed]
    End Sub

End Structure
End Namespace
