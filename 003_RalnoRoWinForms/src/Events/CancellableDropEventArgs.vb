' Carries a drop's source value and text, plus its target control and index, to the handlers,
' which can set Cancel to stop the drop.
Namespace Events
Public Class CancellableDropEventArgs
  Inherits EventArgs

#Region " Properties "

  Private _sourceValue As Int32?
  Private _sourceText As String
  ReadOnly Property SourceValue As Int32?
    Get
      Return _sourceValue
    End Get
  End Property
  ReadOnly Property SourceText As String
    Get
      Return _sourceText
    End Get
  End Property
  Private _targetControl As Control
  ReadOnly Property TargetControl As Control
    Get
      Return _targetControl
    End Get
  End Property
  Private _targetIndex As Int32?
  ReadOnly Property TargetIndex As Int32?
    Get
      Return _targetIndex
    End Get
  End Property
  ''' <summary>
  ''' Starts False. It is the only member a handler can change.
  ''' </summary>
  Public Property Cancel As Boolean

#End Region 'Properties

#Region " Constructors "

  ''' <summary>
  ''' The source value and target index may be Nothing. Every argument is stored as given.
  ''' </summary>
  Public Sub New(sourceValue As Int32?, sourceText As String, targetControl As Control, targetIndex As Int32?)
    _sourceValue = sourceValue
    _sourceText = sourceText
    _targetControl = targetControl
    _targetIndex = targetIndex
    Me.Cancel = False
  End Sub

#End Region 'Constructors

End Class
End Namespace
