' Column names of the Stocktake_SimpleList result; ApplyLinq reads STOCKTAKETYPEID.
Namespace Silos.Stocktake_SimpleList
Public Module Fields

	Public STOCKTAKEID As String = "STOCKTAKEID"
    Public LOCATIONID As String = "LOCATIONID"
    Public STOCKTAKEFULLREF As String = "STOCKTAKEFULLREF"
    Public STOCKTAKETYPEID As String = "STOCKTAKETYPEID"

End Module
End Namespace
