' Lists the column names of the simple-list result set as string fields. ApplyLinq reads the
' STOCKLOCATIONID, ISACTIVE and STOCKLOCATIONNAME columns through them.
Namespace Silos.StockLocation_SimpleList
Public Module Fields

   Public LOCATIONID As String = "LOCATIONID"
   Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
   Public SALESORDERID As String = "SALESORDERID"
   Public ISACTIVE As String = "ISACTIVE"
   Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
   Public PARENTSTOCKLOCATIONNAME As String = "PARENTSTOCKLOCATIONNAME"
   Public LOCATIONNAME As String = "LOCATIONNAME"
   Public STOCKLOCATIONTYPENAME As String = "STOCKLOCATIONTYPENAME"
   Public PARENTPARENTSTOCKLOCATIONNAME As String = "PARENTPARENTSTOCKLOCATIONNAME"
   Public STOCKLOCATIONTYPEID As String = "STOCKLOCATIONTYPEID"
   Public ISPARENTHANDLINGUNIT As String = "ISPARENTHANDLINGUNIT"
   Public ISHANDLINGUNIT As String = "ISHANDLINGUNIT"
   Public ISINTERNAL As String = "ISINTERNAL"
   Public ISMOVEABLE As String = "ISMOVEABLE"

End Module
End Namespace
