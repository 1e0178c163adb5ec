' Column names in the stock location result table. ApplyLinq filters on ISACTIVE,
' STOCKLOCATIONNAME and ISNOTUNKNOWN, and the other names are not read by the filtering code.
Namespace Silos.StockLocation_StockLocationList
Public Module Fields
    Public ISACTIVE As String = "ISACTIVE"
    Public LOCATIONID As String = "LOCATIONID"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public ISNOTUNKNOWN As String = "ISNOTUNKNOWN"
    Public DAYSSINCELASTSTOCKTAKE As String = "DAYSSINCELASTSTOCKTAKE"
    Public LASTSTOCKTAKEDATE As String = "LASTSTOCKTAKEDATE"
    Public ISEXCLUDEFROMSTORAGEINVOICING As String = "ISEXCLUDEFROMSTORAGEINVOICING"
End Module
End Namespace
