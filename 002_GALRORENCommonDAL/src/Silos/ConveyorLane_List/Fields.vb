' Gives each result column of the conveyor lane list a public string variable holding its name,
' for reading columns by name. ApplyLinq reads ISERROR from here.
Namespace Silos.ConveyorLane_List

Public Module Fields

  Public CONVEYORLANEID As String = "CONVEYORLANEID"
  Public ISERROR As String = "ISERROR"
  Public ISOTHEROUTPUT As String = "ISOTHEROUTPUT"
  Public ISOTHEROWNER As String = "ISOTHEROWNER"
  Public ISWORKREQATCHECKIN As String = "ISWORKREQATCHECKIN"
  Public LANENO As String = "LANENO"
  Public ISUNKNOWNOWNER As String = "ISUNKNOWNOWNER"
  Public ISDISPOSAL As String = "ISDISPOSAL"
  Public ISFOREIGNASSETORUNKNOWN As String = "ISFOREIGNASSETORUNKNOWN"
  Public ISQUARANTINEORSTORAGE As String = "ISQUARANTINEORSTORAGE"
  Public ISTRIAGEREFUBISHMENT As String = "ISTRIAGEREFUBISHMENT"
End Module
End Namespace
