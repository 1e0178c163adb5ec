Namespace DBUserRoleSecurity.Editor

  ''' <summary>
  ''' GetState fills this from UserRoleSecurityID, so exactly one flag is True.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)
      _Add = Add
      _Edit = Edit
    End Sub
  End Structure

End Namespace
