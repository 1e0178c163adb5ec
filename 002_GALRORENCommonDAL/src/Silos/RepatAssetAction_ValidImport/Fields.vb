Namespace Silos.RepatAssetAction_ValidImport
''' <summary>
''' Column names for reading MasterData rows; these are public fields, not constants, so they can be
''' reassigned.
''' </summary>
Public Module Fields
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ROWNO As String = "ROWNO"
    Public REPATASSETACTIONID As String = "REPATASSETACTIONID"
    Public REPATASSETACTIONIMPORTID As String = "REPATASSETACTIONIMPORTID"
    Public SUGGESTEDOWNERCLIENTID As String = "SUGGESTEDOWNERCLIENTID"
    Public SUGGESTEDOWNERCLIENTNAME As String = "SUGGESTEDOWNERCLIENTNAME"
End Module
End Namespace
