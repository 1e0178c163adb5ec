' Immutable pair of Add and Edit flags, set once by the constructor; GetState keeps them mutually
' exclusive.
Namespace ExcelImport_UndoDispatchApproval.Editor

    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean

        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub

    End Structure

End Namespace
