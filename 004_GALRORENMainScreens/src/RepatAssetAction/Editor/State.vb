' Holds four screen-mode flags: add, edit, whether claim ownership is answered yes, and whether a
' spawn value was given. Each is set only by the constructor and exposed read-only.
Namespace RepatAssetAction.Editor
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property ClaimOwnershipYNAnswerID_IsYes As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasSpawnCallValue As Boolean

    Public Sub New(Add As Boolean, ClaimOwnershipYNAnswerID_IsYes As Boolean, Edit As Boolean, HasSpawnCallValue As Boolean)
      _Add = Add
      _ClaimOwnershipYNAnswerID_IsYes = ClaimOwnershipYNAnswerID_IsYes
      _Edit = Edit
      _HasSpawnCallValue = HasSpawnCallValue
    End Sub
  End Structure
End Namespace
