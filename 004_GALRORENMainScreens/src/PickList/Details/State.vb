' Holds an immutable snapshot of the PickList details screen's Boolean state flags. They are set
' once through the constructor and exposed as read-only properties.
Namespace PickList.Details
Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  
  Public ReadOnly Property HasNoPickListItem As Boolean
  Public ReadOnly Property HasNoPickListItemGridData As Boolean
  Public ReadOnly Property HasPickListItem As Boolean
  Public ReadOnly Property IsAborted As Boolean
  Public ReadOnly Property IsCancelled As Boolean
  Public ReadOnly Property IsComplete As Boolean
  Public ReadOnly Property IsInbound As Boolean
  Public ReadOnly Property IsLocked As Boolean
  Public ReadOnly Property IsOpen As Boolean
  Public ReadOnly Property IsOutbound As Boolean
  
  ''' <summary>
  ''' All arguments are positional Booleans, so callers must pass them in exactly this order;
  ''' swapping two still compiles. Related flags such as HasPickListItem and HasNoPickListItem are
  ''' stored as given, with no consistency check. A default instance of the structure has every flag
  ''' False.
  ''' </summary>
  Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, 
  ByVal HasNoPickListItem As Boolean, ByVal HasNoPickListItemGridData As Boolean, ByVal HasPickListItem As Boolean, ByVal IsAborted As Boolean, ByVal IsCancelled As Boolean, ByVal IsComplete As Boolean, ByVal IsInbound As Boolean, ByVal IsLocked As Boolean, ByVal IsOpen As Boolean, ByVal IsOutbound As Boolean)
  
    Me.Add = Add
    Me.Edit = Edit   
      
      
    Me.HasNoPickListItem = HasNoPickListItem
    Me.HasNoPickListItemGridData = HasNoPickListItemGridData
    Me.HasPickListItem = HasPickListItem
    Me.IsAborted = IsAborted
    Me.IsCancelled = IsCancelled
    Me.IsComplete = IsComplete
    Me.IsInbound = IsInbound
    Me.IsLocked = IsLocked
    Me.IsOpen = IsOpen
    Me.IsOutbound = IsOutbound
  End Sub
End Structure
End Namespace
