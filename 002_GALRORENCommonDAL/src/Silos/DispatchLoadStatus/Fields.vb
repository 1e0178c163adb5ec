' Column-name constants for dispatch load status rows.
Namespace Silos.DispatchLoadStatus
Public Module Fields
  Public DISPATCHLOADSTATUSID As String = "DISPATCHLOADSTATUSID"
  Public DISPATCHLOADSTATUSNAME As String = "DISPATCHLOADSTATUSNAME"
End Module
End Namespace
