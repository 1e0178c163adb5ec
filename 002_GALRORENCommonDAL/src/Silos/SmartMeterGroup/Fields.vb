' Column name constants for SmartMeterGroup data, each matching its own name.
Namespace Silos.SmartMeterGroup
Public Module Fields
  Public SMARTMETERGROUPID As String = "SMARTMETERGROUPID"
  Public SMARTMETERGROUPNAME As String = "SMARTMETERGROUPNAME"
End Module
End Namespace
