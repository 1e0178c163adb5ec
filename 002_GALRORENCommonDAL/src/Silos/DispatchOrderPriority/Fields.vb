' Public module strings whose values equal their own names; callers may reassign them.
Namespace Silos.DispatchOrderPriority
  Public Module [Fields]
    Public DISPATCHORDERPRIORITYID As String = "DISPATCHORDERPRIORITYID"
    Public PRIORITYNAME As String = "PRIORITYNAME"
  End Module
End Namespace
