' Column names of the simple-list result set; ApplyLinq reads CONSIGNMENTCLIENTID and ISALLOPEN
' through them.
Namespace Silos.DispatchOrder_SimpleList
Public Module Fields
  Public DISPATCHORDERID As String = "DISPATCHORDERID"
  Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
  Public DISPATCHORDERFULLNAME As String = "DISPATCHORDERFULLNAME"
  Public ISALLOPEN As String = "ISALLOPEN"
  Public DISPATCHLOADID As String = "DISPATCHLOADID"

End Module
End Namespace
