' Public string fields, each holding its own name as text, for the invalid-import rows, including
' two error-message fields.
Namespace Silos.StocktakeAssetAudit_InvalidImport
Public Module Fields
  Public ASSETSERIALNO As String = "ASSETSERIALNO"
  Public ERRORMESSAGE As String = "ERRORMESSAGE"
  Public ROWNO As String = "ROWNO"
  Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
  Public STOCKTAKEASSETAUDITIMPORTID As String = "STOCKTAKEASSETAUDITIMPORTID"
  Public STOCKTAKEID As String = "STOCKTAKEID"
End Module
End Namespace
