' Column-name strings for StockLocation_StockCageLabel, each value equal to its own field name.
Namespace Silos.StockLocation_StockCageLabel
Public Module Fields

    Public COMPOSITECLIENTNAME As String = "COMPOSITECLIENTNAME"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public STOCKLOCATIONTYPENAME As String = "STOCKLOCATIONTYPENAME"

End Module
End Namespace
