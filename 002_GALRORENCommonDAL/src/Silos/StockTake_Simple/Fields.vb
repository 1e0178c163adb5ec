' Names the StockTake_Simple result columns as public string fields; being variables, not
' constants, they can be reassigned.
Namespace Silos.StockTake_Simple
    Public Module Fields
        Public STOCKTAKEID As String = "STOCKTAKEID"
        Public STOCKTAKEFULLNAME As String = "STOCKTAKEFULLNAME"
        Public ISSTOCKCAGEASSETWITHOUTRESORT As String = "ISSTOCKCAGEASSETWITHOUTRESORT"
        Public ISDISPATCHPALLETASSETWITHRESORT As String = "ISDISPATCHPALLETASSETWITHRESORT"
    End Module
End Namespace
