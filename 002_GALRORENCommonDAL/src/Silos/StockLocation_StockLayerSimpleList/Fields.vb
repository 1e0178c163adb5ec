' Column names in the stock layer result table, of which ApplyLinq reads ISACTIVE.
Namespace Silos.StockLocation_StockLayerSimpleList
Public Module Fields
    Public ISACTIVE As String = "ISACTIVE"
    Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
End Module
End Namespace
