' Immutable flags saying whether the editor is adding a new item or editing a saved one.
Namespace PickListItem_Unexpected.Editor

    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub

    End Structure

End Namespace
