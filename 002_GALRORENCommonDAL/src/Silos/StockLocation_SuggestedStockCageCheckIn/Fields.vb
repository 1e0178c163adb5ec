' Names the columns of the suggested stock-cage check-in data as upper-case strings. LAYERCOUNT,
' PARENTSTOCKLOCATIONFULLNAME and the two STOCKCAGE entries have no matching CacheItem property.
Namespace Silos.StockLocation_SuggestedStockCageCheckIn

  ''' <summary>
  ''' These are public fields, not constants, so any code can reassign them at run time.
  ''' </summary>
  Public Module Fields

    Public ASSETMATCHTYPEID As String = "ASSETMATCHTYPEID"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public HASCHECKINPHOTO As String = "HASCHECKINPHOTO"
    Public LAYERCOUNT As String = "LAYERCOUNT"
    Public LOCATIONID As String = "LOCATIONID"
    Public PARENTSTOCKLOCATIONFULLNAME As String = "PARENTSTOCKLOCATIONFULLNAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
    Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
    Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    Public COMPOSITEOWNERCLIENTID As String = "COMPOSITEOWNERCLIENTID"
    Public RETURNREASONID As String = "RETURNREASONID"

  End Module

End Namespace
