' Holds two read-only flags that mark the contact editor as adding or editing.
Namespace Contact.Editor
  Public Structure State
    Public ReadOnly Property Add As Boolean

    Public ReadOnly Property Edit As Boolean

    Sub New(Add As Boolean, Edit As Boolean)
      _Add = Add
      _Edit = Edit
    End Sub
  End Structure
End Namespace
