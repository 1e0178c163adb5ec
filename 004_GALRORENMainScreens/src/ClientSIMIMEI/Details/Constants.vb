' Holds the tab and grid names for the valid and invalid halves of a SIM/IMEI import, with its
' commit, cancel, discard, export and edit keys. Each grid value is its tab value with "Grid"
' appended.
Namespace ClientSIMIMEI.Details
    Module Constants
        Public Const TAB_CLIENTSIMIMEI_VALIDIMPORT As String = "ClientSIMIMEI_ValidImport"
        Public Const TAB_CLIENTSIMIMEI_INVALIDIMPORT As String = "ClientSIMIMEI_InvalidImport"

        Public Const CLIENTSIMIMEI_VALIDIMPORTGRID As String = "ClientSIMIMEI_ValidImportGrid"
        Public Const CLIENTSIMIMEI_INVALIDIMPORTGRID As String = "ClientSIMIMEI_InvalidImportGrid"

        ''' <summary>
        ''' These three values equal the import keys in DestructionApprovalImport.Details, so only
        ''' the namespace separates them.
        ''' </summary>
        Public Const COMMITIMPORTBUTTON As String = "COMMITIMPORTBUTTON"
        Public Const CANCELIMPORTBUTTON As String = "CANCELIMPORTBUTTON"
        Public Const DISCARDINVALIDROWSBUTTON As String = "DISCARDINVALIDROWSBUTTON"
        Public Const EXPORTCLIENTSIMIMEI_INVALIDIMPORTBUTTON As String = "EXPORTCLIENTSIMIMEI_INVALIDIMPORTBUTTON"
        Public Const CLIENTSIMIMEI_INVALIDIMPORTGRID_EDITCLIENTSIMIMEIBUTTON As String = "CLIENTSIMIMEI_INVALIDIMPORTGRID_EDITCLIENTSIMIMEIBUTTON"
    End Module
End Namespace
