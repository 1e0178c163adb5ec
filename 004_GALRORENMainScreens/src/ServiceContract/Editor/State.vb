' Holds two read-only flags, Add and Edit, fixed by the constructor; a default State has both set
' to False.
Namespace ServiceContract.Editor

  Public Structure State

    Private _Add As Boolean
    Private _Edit As Boolean

    Public ReadOnly Property Add As Boolean
      Get
        Return _Add
      End Get
    End Property

    Public ReadOnly Property Edit As Boolean
      Get
        Return _Edit
      End Get
    End Property


    Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
      Me._Add = Add
      Me._Edit = Edit
    End Sub

  End Structure


End Namespace
