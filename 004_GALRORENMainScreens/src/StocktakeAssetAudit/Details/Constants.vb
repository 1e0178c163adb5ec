Namespace StocktakeAssetAudit.Details
''' <summary>
''' These names and values repeat the other import Details modules. Separate namespaces keep them
''' apart, but importing two of them makes unqualified names ambiguous.
''' </summary>
Module Constants
    Public Const TAB_STOCKTAKEASSETAUDIT_VALIDIMPORT = "StocktakeAssetAudit_ValidImport"
    Public Const TAB_STOCKTAKEASSETAUDIT_INVALIDIMPORT = "StocktakeAssetAudit_InvalidImport"

    Public Const STOCKTAKEASSETAUDIT_VALIDIMPORTGRID = "StocktakeAssetAudit_ValidImportGrid"
    Public Const STOCKTAKEASSETAUDIT_INVALIDIMPORTGRID = "StocktakeAssetAudit_InvalidImportGrid"

    Public Const COMMITIMPORTBUTTON = "COMMITIMPORTBUTTON"
    Public Const CANCELIMPORTBUTTON = "CANCELIMPORTBUTTON"
    Public Const DISCARDINVALIDROWSBUTTON = "DISCARDINVALIDROWSBUTTON"
    Public Const EXPORTSTOCKTAKEASSETAUDIT_INVALIDIMPORTBUTTON = "EXPORTSTOCKTAKEASSETAUDIT_INVALIDIMPORTBUTTON"

    '< Could create a new grid for consistency with Edit Stock Location but not practical
    Public Const STOCKTAKEASSETAUDIT_INVALIDIMPORTGRID_EDITSTOCKTAKEASSETAUDITBUTTON = "STOCKTAKEASSETAUDIT_INVALIDIMPORTGRID_EDITSTOCKTAKEASSETAUDITBUTTON" ' < Uses the Invalid Import Grid rather than the Stock Location Grid 
End Module
End Namespace
