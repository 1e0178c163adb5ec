' Column-name constants for StocktakeItemStatus rows, shared by code that reads these fields by
' name.
Namespace Silos.StocktakeItemStatus
Public Module Fields
    Public STOCKTAKEITEMSTATUSID As String = "STOCKTAKEITEMSTATUSID"
    Public STOCKTAKEITEMSTATUSNAME As String = "STOCKTAKEITEMSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ISUSEROPTION As String = "ISUSEROPTION"
    Public ISALLASSET As String = "ISALLASSET"
    Public ISALLITEM As String = "ISALLITEM"
End Module
End Namespace
