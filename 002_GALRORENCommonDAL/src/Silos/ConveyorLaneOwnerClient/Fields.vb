' Upper-case column name strings, held in public module fields that any caller can reassign.
Namespace Silos.ConveyorLaneOwnerClient
Public Module Fields
  Public ADDEDTEXT As String = "ADDEDTEXT"
  Public CONVEYORLANEID As String = "CONVEYORLANEID"
  Public CONVEYORLANEOWNERCLIENTID As String = "CONVEYORLANEOWNERCLIENTID"
  Public OWNERCLIENTID As String = "OWNERCLIENTID"
End Module
End Namespace
