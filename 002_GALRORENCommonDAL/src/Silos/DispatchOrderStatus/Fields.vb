' Public module strings valued as their own names and reassignable by callers.
Namespace Silos.DispatchOrderStatus
  Public Module [Fields]
    Public DISPATCHORDERSTATUSID As String = "DISPATCHORDERSTATUSID"
    Public DISPATCHORDERSTATUSNAME As String = "DISPATCHORDERSTATUSNAME"
  End Module
End Namespace
