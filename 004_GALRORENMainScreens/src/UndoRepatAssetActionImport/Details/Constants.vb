Namespace UndoRepatAssetActionImport.Details
''' <summary>
''' This module duplicates the other import Details modules' button names and values. Only the
''' namespace separates them, so import at most one unqualified.
''' </summary>
Module Constants
    Public Const TAB_UNDOREPATASSETACTION_VALIDIMPORT = "UndoRepatAssetAction_ValidImport"
    Public Const TAB_UNDOREPATASSETACTION_INVALIDIMPORT = "UndoRepatAssetAction_InvalidImport"

    Public Const UNDOREPATASSETACTION_VALIDIMPORTGRID = "UndoRepatAssetAction_ValidImportGrid"
    Public Const UNDOREPATASSETACTION_INVALIDIMPORTGRID = "UndoRepatAssetAction_InvalidImportGrid"

    Public Const COMMITIMPORTBUTTON = "COMMITIMPORTBUTTON"
    Public Const CANCELIMPORTBUTTON = "CANCELIMPORTBUTTON"
    Public Const DISCARDINVALIDROWSBUTTON = "DISCARDINVALIDROWSBUTTON"
    Public Const EXPORTUNDOREPATASSETACTIONIMPORTBUTTON = "EXPORTUNDOREPATASSETACTIONIMPORTBUTTON"

    '< Could create a new grid for consistency with Edit Stock Location but not practical
    Public Const UNDOREPATASSETACTION_INVALIDIMPORTGRID_EDITUNDOREPATASSETACTIONBUTTON = "UNDOREPATASSETACTION_INVALIDIMPORTGRID_EDITUNDOREPATASSETACTIONBUTTON" ' < Uses the Invalid Import Grid rather than the Stock Location Grid 
End Module
End Namespace
