' Column-name constants for reading rows of the cached valid-import result table.
Namespace Silos.ForeignAssetAction_ValidImport
Public Module Fields
  Public ACTIONTEXT As String = "ACTIONTEXT"
  Public ASSETSERIALNO As String = "ASSETSERIALNO"
  Public ROWNO As String = "ROWNO"
  Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
  Public IMPORTFOREIGNASSETACTIONID As String = "IMPORTFOREIGNASSETACTIONID"
End Module
End Namespace
