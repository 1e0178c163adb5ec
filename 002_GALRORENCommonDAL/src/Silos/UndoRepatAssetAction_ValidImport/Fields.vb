' Holds column names of this silo's result rows as strings, keeping the literal column names in
' one place.
Namespace Silos.UndoRepatAssetAction_ValidImport
  Public Module Fields
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public OWNERCLIENTID As String = "OWNERCLIENTID"
    Public REPATASSETDECISIONNAME As String = "REPATASSETDECISIONNAME"
    Public ROWNO As String = "ROWNO"
    Public UNDOREPATASSETACTIONIMPORTID As String = "UNDOREPATASSETACTIONIMPORTID"
  End Module
End Namespace
