' Holds the column names of the stock-take search result as public string fields that can serve as
' keys for reading rows. Because they are fields rather than Const, they can be reassigned at run
' time.
Namespace Silos.StockLocation_StockTakeSearch

Public Module Fields

  Public PARENTHANDLINGUNITSTOCKLOCATIONNAME As String = "PARENTHANDLINGUNITSTOCKLOCATIONNAME"
  Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
  Public STOCKTAKEITEMSTATUSID As String = "STOCKTAKEITEMSTATUSID"
  Public STOCKTAKEITEMSTATUSNAME As String = "STOCKTAKEITEMSTATUSNAME"
  Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
  Public ISHANDLINGUNIT As String = "ISHANDLINGUNIT"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module


End Namespace
