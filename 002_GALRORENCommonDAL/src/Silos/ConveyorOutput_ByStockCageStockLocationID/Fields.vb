' Column-name strings, each equal to its own name, for dispatch order and stock location columns.
Namespace Silos.ConveyorOutput_ByStockCageStockLocationID
Public Module Fields

    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
    Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"

End Module
End Namespace
