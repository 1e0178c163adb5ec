Namespace SalesOrderLine_Destruction.Editor
''' <summary>
''' A fixed snapshot of screen flags, set only through the constructor.
''' </summary>
Public Structure State
  ''' <summary>
  ''' Add and Edit are separate flags, and nothing here stops both being True or both False.
  ''' </summary>
  Public ReadOnly Property Add() As Boolean
  Public ReadOnly Property Edit() As Boolean
  Public ReadOnly Property IsNotSIMRecoveryAtDestruction() As Boolean
  Public ReadOnly Property SIMRecoveredYNAnswerID_IsNo() As Boolean
  ''' <summary>
  ''' As a Structure, a default State (New State() or an unassigned variable) skips this constructor
  ''' and has all four flags False.
  ''' </summary>
  Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsNotSIMRecoveryAtDestruction As Boolean, ByVal SIMRecoveredYNAnswerID_IsNo As Boolean)
    _Add = Add
    _Edit = Edit
    _IsNotSIMRecoveryAtDestruction = IsNotSIMRecoveryAtDestruction
    _SIMRecoveredYNAnswerID_IsNo = SIMRecoveredYNAnswerID_IsNo
  End Sub
End Structure
End Namespace
