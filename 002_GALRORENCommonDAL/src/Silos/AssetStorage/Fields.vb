' Column-name strings for asset storage rows; each value is the upper-case text of its own member
' name.
Namespace Silos.AssetStorage
Public Module Fields
  Public ASSETSTORAGEID As String = "ASSETSTORAGEID"
  Public ENDDATE As String = "ENDDATE"
  Public SALESORDERLINEID As String = "SALESORDERLINEID"
  Public STARTDATE As String = "STARTDATE"
  Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
  Public ADDEDTEXT As String = "ADDEDTEXT"
  Public ASSETSTORAGEDAYS As String = "ASSETSTORAGEDAYS"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
