' Declares five public module-level strings, each holding its own identifier as text, naming
' result columns by their upper-case names.
Namespace Silos.StocktakeStockLocation_TempStockCageStockLocationID
Public Module Fields


  Public LAYERCOUNT As String = "LAYERCOUNT"
  Public PARENTSTOCKLOCATIONFULLNAME As String = "PARENTSTOCKLOCATIONFULLNAME"
  Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
  Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
  Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
End Module
End Namespace
