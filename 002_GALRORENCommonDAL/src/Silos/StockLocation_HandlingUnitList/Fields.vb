' Names the table columns by their string keys. CacheItem's ApplyLinq reads six of them: ISACTIVE,
' LOCATIONID, PARENTSTOCKLOCATIONID, STOCKLOCATIONNAME, CONSIGNMENTCLIENTID and ISINTERNAL.
Namespace Silos.StockLocation_HandlingUnitList
Public Module Fields

  ''' <summary>
  ''' These are public fields rather than constants, so any code can reassign one and change which
  ''' column gets read.
  ''' </summary>
  Public ADDEDTEXT As String = "ADDEDTEXT"
  Public ISACTIVE As String = "ISACTIVE"
  Public LOCATIONID As String = "LOCATIONID"
  Public LOCATIONNAME As String = "LOCATIONNAME"
  Public PARENTSTOCKLOCATIONID As String = "PARENTSTOCKLOCATIONID"
  Public PARENTSTOCKLOCATIONNAME As String = "PARENTSTOCKLOCATIONNAME"
  Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
  Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
  Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
  Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
  Public ISINTERNAL As String = "ISINTERNAL"
  Public STOCKCAGECOUNT As String = "STOCKCAGECOUNT"
  Public ASSETCOUNT As String = "ASSETCOUNT"
  Public ISLASTADDED As String = "ISLASTADDED"

End Module
End Namespace
