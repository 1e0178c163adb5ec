' An immutable set of eight flags describing the load's add or edit mode and its status, all
' supplied in one constructor call.
Namespace SalesOrderLoad.Details
Public Structure State
  ReadOnly Property Add As Boolean
  ReadOnly Property Edit As Boolean
  ReadOnly Property HasNoLoadTypeID As Boolean
  ReadOnly Property IsCancelled As Boolean
  ReadOnly Property IsComplete As Boolean
  ReadOnly Property IsDelivered As Boolean
  ReadOnly Property IsDeliveredPartial As Boolean
  ReadOnly Property TBC As Boolean
  ''' <summary>
  ''' All eight parameters are Boolean and positional, so swapping two at a call site still
  ''' compiles; keep call sites in this order.
  ''' </summary>
  Public Sub New(Add As Boolean, Edit As Boolean, HasNoLoadTypeID As Boolean, IsCancelled As Boolean, IsComplete As Boolean, IsDelivered As Boolean, IsDeliveredPartial As Boolean, TBC As Boolean)
    _Add = Add
    _Edit = Edit
    _HasNoLoadTypeID = HasNoLoadTypeID
    _IsCancelled = IsCancelled
    _IsComplete = IsComplete
    _IsDelivered = IsDelivered
    _IsDeliveredPartial = IsDeliveredPartial
    _TBC = TBC
  End Sub
End Structure
End Namespace
