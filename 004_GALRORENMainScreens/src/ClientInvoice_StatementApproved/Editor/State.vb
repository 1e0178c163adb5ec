' Holds two read-only flags, Add and Edit, set once by the constructor.
Namespace ClientInvoice_StatementApproved.Editor

Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)
        _Add = Add
        _Edit = Edit
    End Sub

End Structure

End Namespace
