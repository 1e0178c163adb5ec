' Holds the column names of the suggested dispatch pallet result as public string fields usable as
' row keys. Because they are fields rather than Const, they can be reassigned at run time.
Namespace Silos.StockLocation_SuggestedDispatchPallet

Public Module Fields

  Public ASSETID As String = "ASSETID"
  Public DISPATCHORDERID As String = "DISPATCHORDERID"
  Public DISPATCHPALLETSTOCKLOCATIONID As String = "DISPATCHPALLETSTOCKLOCATIONID"
  Public DISPATCHPALLETSTOCKLOCATIONNAME As String = "DISPATCHPALLETSTOCKLOCATIONNAME"
  Public LAYERCOUNT As String = "LAYERCOUNT"
  Public PARENTSTOCKLOCATIONFULLNAME As String = "PARENTSTOCKLOCATIONFULLNAME"
  Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"

End Module


End Namespace
