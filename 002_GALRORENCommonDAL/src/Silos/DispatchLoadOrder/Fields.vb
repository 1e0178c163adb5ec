' Column-name constants for dispatch load order rows, each string equal to its member name.
Namespace Silos.DispatchLoadOrder
Public Module Fields
  Public DISPATCHLOADID As String = "DISPATCHLOADID"
  Public DISPATCHLOADORDERID As String = "DISPATCHLOADORDERID"
  Public DISPATCHORDERID As String = "DISPATCHORDERID"
  Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
  Public TRANSPORTCOST As String = "TRANSPORTCOST"
  Public DISPATCHLOADNOTEXT As String = "DISPATCHLOADNOTEXT"
End Module
End Namespace
