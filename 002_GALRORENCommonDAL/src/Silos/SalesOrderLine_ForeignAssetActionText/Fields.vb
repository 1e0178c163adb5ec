' Column-name constants for the foreign asset action text rows, each string equal to its own
' identifier.
Namespace Silos.SalesOrderLine_ForeignAssetActionText
Public Module Fields
Public FOREIGNASSETACTIONTEXTID As String = "FOREIGNASSETACTIONTEXTID"
Public ASSETTYPEID As String = "ASSETTYPEID"
Public FILTERASSETMODELID As String = "FILTERASSETMODELID"
Public FOREIGNASSETACTIONFULLTEXT As String = "FOREIGNASSETACTIONFULLTEXT"
Public CLIENTID As String = "CLIENTID"
End Module
End Namespace
