' Counts pending events. HasEvents stays true while increments outnumber decrements.
Namespace Helpers
Public Class EventTallyHelper

#Region " Declarations "

  Private _tallyLength As Int32

#End Region 'Declarations

#Region " Properties "

  Public ReadOnly Property HasEvents As Boolean
    Get
      Return _tallyLength > 0
    End Get
  End Property

#End Region 'Properties

#Region " Methods "

  Public Sub Increment()
    _tallyLength += 1
  End Sub

  Public Sub Decrement()
    ' The count is not floored, so extra decrements leave it negative and HasEvents False.
    _tallyLength -= 1
  End Sub

  Public Sub Reset()
    _tallyLength = 0
  End Sub

#End Region 'Methods

End Class
End Namespace
