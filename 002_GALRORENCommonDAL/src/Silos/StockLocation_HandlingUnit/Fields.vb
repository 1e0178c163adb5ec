' Names the columns of the stock-location handling-unit result set once, so row lookups share one
' spelling. Each value is the same text as its member name. These are ordinary public fields, not
' Const, so any code can assign them at run time.
Namespace Silos.StockLocation_HandlingUnit
Public Module Fields
    Public HANDLINGUNITSTOCKLOCATIONID As String = "HANDLINGUNITSTOCKLOCATIONID"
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
    Public STOCKCAGEMOVEMENTCOUNT As String = "STOCKCAGEMOVEMENTCOUNT"
    Public HANDLINGUNITMOVEMENTCOUNT As String = "HANDLINGUNITMOVEMENTCOUNT"
    Public ASSETCOUNT As String = "ASSETCOUNT"
End Module
End Namespace
