' Holds four read-only flags describing the editor's current mode, set once through the
' constructor.
Namespace ClientInvoiceCreditLine.Editor

  Public Structure State

    Private _Add As Boolean
    Private _Edit As Boolean
    Private _IsManual As Boolean
    Private _IsNotFutureVersionAndIsNotManual As Boolean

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

    Public ReadOnly Property IsManual As Boolean
      Get
        Return _IsManual
      End Get
    End Property

    Public ReadOnly Property IsNotFutureVersionAndIsNotManual As Boolean
      Get
        Return _IsNotFutureVersionAndIsNotManual
      End Get
    End Property

    ''' <summary>
    ''' Arguments map in order to the four properties; with no setters, a changed mode needs a new
    ''' State, and a default State has every flag False.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, IsManual As Boolean, IsNotFutureVersionAndIsNotManual As Boolean)
      _Add = Add
      _Edit = Edit
      _IsManual = IsManual
      _IsNotFutureVersionAndIsNotManual = IsNotFutureVersionAndIsNotManual
    End Sub

  End Structure
End Namespace
