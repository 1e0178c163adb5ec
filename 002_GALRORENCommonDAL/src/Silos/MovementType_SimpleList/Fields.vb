' Column names of the MovementType list; ApplyLinq reads the two ISALL columns as Booleans.
Namespace Silos.MovementType_SimpleList
Public Module Fields
  Public MOVEMENTTYPEID As String = "MOVEMENTTYPEID"
	Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"
  Public ISALLASSET As String = "ISALLASSET"
  Public ISALLSTOCKLOCATION As String = "ISALLSTOCKLOCATION"
End Module
End Namespace
