' Names the columns of the stock location list result as upper-case strings, so code can refer to
' them without repeating the literals. ApplyLinq uses STOCKLOCATIONNAME for its filter.
Namespace Silos.StocktakeStockLocation_DispatchPalletList
    Public Module Fields

        ''' <summary>
        ''' Public fields rather than constants, so they can be reassigned at run time, which would
        ''' change every lookup that reads them.
        ''' </summary>
        Public STOCKTAKEID As String = "STOCKTAKEID"
        Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
        Public COMPLETEDDATETIME As String = "COMPLETEDDATETIME"
        Public COMPLETEDBYUSERINITIALS As String = "COMPLETEDBYUSERINITIALS"
        Public EXPECTEDCOUNT As String = "EXPECTEDCOUNT"
        Public ORIGINALCOUNT As String = "ORIGINALCOUNT"
        Public UNEXPECTEDCOUNT As String = "UNEXPECTEDCOUNT"
        Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
        Public MISSINGCOUNT As String = "MISSINGCOUNT"
        Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
        Public PENDINGCOUNT As String = "PENDINGCOUNT"
        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
        Public STOCKTAKESTATUSNAME As String = "STOCKTAKESTATUSNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public LOCATIONNAME As String = "LOCATIONNAME"

    End Module
End Namespace
