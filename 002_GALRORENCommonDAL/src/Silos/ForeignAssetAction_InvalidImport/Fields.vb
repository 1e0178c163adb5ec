' Column-name constants for reading rows of the cached table; the invalid-import set also names
' the error message and short error message columns.
Namespace Silos.ForeignAssetAction_InvalidImport
Public Module Fields
  Public ACTIONTEXT As String = "ACTIONTEXT"
  Public ASSETSERIALNO As String = "ASSETSERIALNO"
  Public ROWNO As String = "ROWNO"
  Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
  Public IMPORTFOREIGNASSETACTIONID As String = "IMPORTFOREIGNASSETACTIONID"
  Public ERRORMESSAGE As String = "ERRORMESSAGE"
  Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
End Module
End Namespace
