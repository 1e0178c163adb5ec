' Holds column names of this silo's result rows as strings, keeping the literal column names in
' one place.
Namespace Silos.UndoRepatAssetAction_InvalidImport
  Public Module Fields
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ERRORMESSAGE As String = "ERRORMESSAGE"
    Public OWNERCLIENTID As String = "OWNERCLIENTID"
    Public ROWNO As String = "ROWNO"
    Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
    Public UNDOREPATASSETACTIONIMPORTID As String = "UNDOREPATASSETACTIONIMPORTID"
  End Module
End Namespace
