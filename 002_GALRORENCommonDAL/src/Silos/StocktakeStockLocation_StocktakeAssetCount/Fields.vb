' Exposes this silo's field names as strings, each value spelled exactly like its identifier.
Namespace Silos.StocktakeStockLocation_StocktakeAssetCount
Public Module Fields
  ''' <summary>
  ''' These are public module fields, not Const, so any code can reassign these values at run time.
  ''' </summary>
  Public PENDINGCOUNT As String = "PENDINGCOUNT"
  Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
  Public UNEXPECTEDCOUNT As String = "UNEXPECTEDCOUNT"
  Public EXPECTEDCOUNT As String = "EXPECTEDCOUNT"
  Public PENDINGINASSETAUDITCOUNT As String = "PENDINGINASSETAUDITCOUNT"
  Public FOUNDINASSETAUDITCOUNT As String = "FOUNDINASSETAUDITCOUNT"
  Public EXPECTEDINVALIDASSETCOUNT As String = "EXPECTEDINVALIDASSETCOUNT"
  Public PENDINGINVALIDASSETCOUNT As String = "PENDINGINVALIDASSETCOUNT"
End Module
End Namespace
