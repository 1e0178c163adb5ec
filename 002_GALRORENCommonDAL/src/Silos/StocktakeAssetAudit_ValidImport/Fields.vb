' Public string fields, each holding its own name as text, for the valid-import rows; there are
' four, none for errors.
Namespace Silos.StocktakeAssetAudit_ValidImport
Public Module Fields
  Public ASSETSERIALNO As String = "ASSETSERIALNO"
  Public ROWNO As String = "ROWNO"
  Public STOCKTAKEASSETAUDITIMPORTID As String = "STOCKTAKEASSETAUDITIMPORTID"
  Public STOCKTAKEID As String = "STOCKTAKEID"
End Module
End Namespace
