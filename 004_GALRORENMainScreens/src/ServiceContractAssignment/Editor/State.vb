' Holds two read-only flags, Add and Edit, which are set only through the constructor; a default
' State has both False.
Namespace ServiceContractAssignment.Editor

  Public Structure State

    Private _Add As Boolean
    Private _Edit As Boolean

    Public ReadOnly Property Add() As Boolean
      Get
        Return _Add
      End Get
    End Property

    Public ReadOnly Property Edit() As Boolean
      Get
        Return _Edit
      End Get
    End Property

    Public Sub New(Add As Boolean,
                   Edit As Boolean)
      _Add = Add
      _Edit = Edit
    End Sub

  End Structure

End Namespace
