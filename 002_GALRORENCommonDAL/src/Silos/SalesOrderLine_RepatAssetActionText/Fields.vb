' Column names for the action-text rows, each string equal to its name; they are reassignable
' Public fields, not constants.
Namespace Silos.SalesOrderLine_RepatAssetActionText
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public FILTERASSETMODELID As String = "FILTERASSETMODELID"
    Public REPATASSETACTIONTEXTID As String = "REPATASSETACTIONTEXTID"
    Public REPATASSETACTIONFULLTEXT As String = "REPATASSETACTIONFULLTEXT"
    Public FILTERASSETTYPEID As String = "FILTERASSETTYPEID"
End Module
End Namespace
