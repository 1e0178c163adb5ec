' Column names of the stock-cage validation result rows, covering identity, location, count and
' status columns. Callers use them to read MasterData fields by name.
Namespace Silos.DispatchOrder_StockCageValidate
Public Module Fields
  Public ISACTIVE As String = "ISACTIVE"
  Public ISWHOLESTOCKCAGE As String = "ISWHOLESTOCKCAGE"
  Public DISPATCHORDERID As String = "DISPATCHORDERID"
  Public HASDISPATCHORDERSTOCKLOCATION As String = "HASDISPATCHORDERSTOCKLOCATION"
  Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
  Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
  Public LOCATIONID As String = "LOCATIONID"
  Public LOCATIONNAME As String = "LOCATIONNAME"
  Public PICKEDMOVEMENTCOUNT As String = "PICKEDMOVEMENTCOUNT"
  Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
  Public ISEMPTY As String = "ISEMPTY"

End Module
End Namespace
