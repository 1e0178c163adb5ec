' Declares column-name strings for the stocktake stock-location list. Each holds the same
' upper-case text as its own name, so code can refer to a column through a checked identifier
' rather than a literal.
Namespace Silos.StocktakeStockLocation_StockLocationList
    Public Module Fields
        ''' <summary>
        ''' As Public fields of a Module rather than Const values, these can be used without
        ''' qualifying them by Fields and can be reassigned at run time.
        ''' </summary>
        Public COMPLETEDBYUSERINITIALS As String = "COMPLETEDBYUSERINITIALS"
        Public COMPLETEDDATETIME As String = "COMPLETEDDATETIME"
        Public EXPECTEDCOUNT As String = "EXPECTEDCOUNT"
        Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
        Public MISSINGCOUNT As String = "MISSINGCOUNT"
        Public ORIGINALCOUNT As String = "ORIGINALCOUNT"
        Public PENDINGCOUNT As String = "PENDINGCOUNT"
        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
        Public STOCKTAKEID As String = "STOCKTAKEID"
        Public STOCKTAKESTATUSNAME As String = "STOCKTAKESTATUSNAME"
        Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public UNEXPECTEDCOUNT As String = "UNEXPECTEDCOUNT"
        Public EXPECTEDINDIFFERENTHUCOUNT As String = "EXPECTEDINDIFFERENTHUCOUNT"
        Public EXPECTEDINUNEXPECTEDHUCOUNT As String = "EXPECTEDINUNEXPECTEDHUCOUNT"
        Public MISSINGFROMUNEXPECTEDHUCOUNT As String = "MISSINGFROMUNEXPECTEDHUCOUNT"
        Public MISSINGINMISSINGHUCOUNT As String = "MISSINGINMISSINGHUCOUNT"
        Public PENDINGINUNEXPECTEDHUCOUNT As String = "PENDINGINUNEXPECTEDHUCOUNT"
        Public PENDINGINPENDINGHUCOUNT As String = "PENDINGINPENDINGHUCOUNT"
    End Module
End Namespace
