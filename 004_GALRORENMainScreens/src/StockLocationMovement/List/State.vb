' Immutable value holding one flag, HasNoGridData, set only through its constructor.
Option Explicit On
Option Strict On

Imports GALROREN.Common

Namespace StockLocationMovement.List

  Public Structure State

    Public ReadOnly Property HasNoGridData() As Boolean

    Public Sub New(HasNoGridData As Boolean)
      _HasNoGridData = HasNoGridData
    End Sub
  End Structure

End Namespace
