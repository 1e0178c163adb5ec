' Upper-case column-name strings for stocktake stock location data. They are public module fields
' rather than constants, so any code can reassign them at run time.
Namespace Silos.StocktakeStockLocation
Public Module Fields
Public HASPENDING As String = "HASPENDING"
Public ISASSETAUDIT As String = "ISASSETAUDIT"
Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
Public STOCKTAKEID As String = "STOCKTAKEID"
Public LOCATIONID As String = "LOCATIONID"
Public STOCKTAKETYPEID As String = "STOCKTAKETYPEID"
Public ISDISPATCHPALLETASSETWITHRESORT As String = "ISDISPATCHPALLETASSETWITHRESORT"
End Module
End Namespace
