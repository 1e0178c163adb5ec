Namespace UndoDispatchApprovalImport.Details
''' <summary>
''' These names and values mirror the other import Details modules. Separate namespaces keep them
''' apart, but importing two of them makes unqualified names ambiguous.
''' </summary>
Module Constants
    Public Const TAB_UNDODISPATCHAPPROVAL_VALIDIMPORT = "UndoDispatchApproval_ValidImport"
    Public Const TAB_UNDODISPATCHAPPROVAL_INVALIDIMPORT = "UndoDispatchApproval_InvalidImport"

    Public Const UNDODISPATCHAPPROVAL_VALIDIMPORTGRID = "UndoDispatchApproval_ValidImportGrid"
    Public Const UNDODISPATCHAPPROVAL_INVALIDIMPORTGRID = "UndoDispatchApproval_InvalidImportGrid"

    Public Const COMMITIMPORTBUTTON = "COMMITIMPORTBUTTON"
    Public Const CANCELIMPORTBUTTON = "CANCELIMPORTBUTTON"
    Public Const DISCARDINVALIDROWSBUTTON = "DISCARDINVALIDROWSBUTTON"
    Public Const EXPORTUNDODISPATCHAPPROVALIMPORTBUTTON = "EXPORTUNDODISPATCHAPPROVALIMPORTBUTTON"

    '< Could create a new grid for consistency with Edit Stock Location but not practical
    Public Const UNDODISPATCHAPPROVAL_INVALIDIMPORTGRID_EDITUNDODISPATCHAPPROVALIMPORTBUTTON = "UNDODISPATCHAPPROVAL_INVALIDIMPORTGRID_EDITUNDODISPATCHAPPROVALIMPORTBUTTON" ' < Uses the Invalid Import Grid rather than the Stock Location Grid
End Module
End Namespace
