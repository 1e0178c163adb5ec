' Column-name constants for StocktakeItem result rows, used to read fields by name instead of
' repeating string literals.
Namespace Silos.StocktakeItem
Public Module Fields
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public STOCKTAKEITEMID As String = "STOCKTAKEITEMID"
    Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
    Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
    Public PARENTHANDLINGUNITSTOCKLOCATIONNAME As String = "PARENTHANDLINGUNITSTOCKLOCATIONNAME"
    Public STOCKTAKEITEMSTATUSID As String = "STOCKTAKEITEMSTATUSID"
    Public STOCKTAKEITEMSTATUSNAME As String = "STOCKTAKEITEMSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public STOCKTAKEID As String = "STOCKTAKEID"
End Module
End Namespace
