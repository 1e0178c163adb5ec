' Immutable set of three flags, assigned once through the constructor, that describes the editor's
' mode and line status.
Namespace ClientInvoiceDebitLine.Editor
    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property IsNotFutureVersionAndIsNotManual As Boolean


        Public Sub New(Add As Boolean, Edit As Boolean, IsNotFutureVersionAndIsNotManual As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.IsNotFutureVersionAndIsNotManual = IsNotFutureVersionAndIsNotManual

        End Sub
    End Structure
End Namespace
