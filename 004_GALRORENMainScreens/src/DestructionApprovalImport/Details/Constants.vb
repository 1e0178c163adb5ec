' Holds the tab and grid names for the valid and invalid halves of a destruction approval import,
' with its commit, cancel, discard, export and edit keys. Each grid value is its tab value with
' "Grid" appended.
Namespace DestructionApprovalImport.Details
    Module Constants


        Public Const TAB_DESTRUCTIONAPPROVAL_VALIDIMPORT As String = "DestructionApproval_ValidImport"
        Public Const TAB_DESTRUCTIONAPPROVAL_INVALIDIMPORT As String = "DestructionApproval_InvalidImport"

        Public Const DESTRUCTIONAPPROVAL_VALIDIMPORTGRID As String = "DestructionApproval_ValidImportGrid"
        Public Const DESTRUCTIONAPPROVAL_INVALIDIMPORTGRID As String = "DestructionApproval_InvalidImportGrid"

        ''' <summary>
        ''' These three values equal the import keys in ClientSIMIMEI.Details, so only the namespace
        ''' separates them.
        ''' </summary>
        Public Const COMMITIMPORTBUTTON As String = "COMMITIMPORTBUTTON"
        Public Const CANCELIMPORTBUTTON As String = "CANCELIMPORTBUTTON"
        Public Const DISCARDINVALIDROWSBUTTON As String = "DISCARDINVALIDROWSBUTTON"
        Public Const EXPORTDESTRUCTIONAPPROVED_INVALIDIMPORTBUTTON As String = "EXPORTDESTRUCTIONAPPROVED_INVALIDIMPORTBUTTON"
        Public Const DESTRUCTIONAPPROVAL_INVALIDIMPORTGRID_EDITDESTRUCTIONAPPROVALBUTTON As String = "DESTRUCTIONAPPROVAL_INVALIDIMPORTGRID_EDITDESTRUCTIONAPPROVALBUTTON"

    End Module
End Namespace
