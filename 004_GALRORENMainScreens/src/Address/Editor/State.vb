' Immutable value carrying three flags: add mode, edit mode and a missing postcode, each fixed by
' the constructor.
Namespace Address.Editor

  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoPostcode As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoPostcode As Boolean)
      Me.Add = Add
      Me.Edit = Edit
      Me.HasNoPostcode = HasNoPostcode
    End Sub
  End Structure

End Namespace
