Namespace ClientAssetImport_TorviNo.Details

''' <summary>
''' Keys for the TorviNo import details screen. Each grid value is its tab value plus "Grid", for
''' the valid and the invalid rows.
''' </summary>
Module Constants

    Public Const TAB_CLIENTASSETIMPORT_TORVINO_VALIDIMPORT As String = "ClientAssetImport_TorviNo_ValidImport"
    Public Const TAB_CLIENTASSETIMPORT_TORVINO_INVALIDIMPORT As String = "ClientAssetImport_TorviNo_InvalidImport"

    Public Const CLIENTASSETIMPORT_TORVINO_VALIDIMPORTGRID As String = "ClientAssetImport_TorviNo_ValidImportGrid"
    Public Const CLIENTASSETIMPORT_TORVINO_INVALIDIMPORTGRID As String = "ClientAssetImport_TorviNo_InvalidImportGrid"

    ''' <summary>
    ''' The commit, cancel, discard and export keys are unprefixed. Only the row edit key carries
    ''' the invalid grid's name.
    ''' </summary>
    Public Const COMMITIMPORTBUTTON As String = "COMMITIMPORTBUTTON"
    Public Const CANCELIMPORTBUTTON As String = "CANCELIMPORTBUTTON"
    Public Const DISCARDINVALIDROWSBUTTON As String = "DISCARDINVALIDROWSBUTTON"
    Public Const EXPORTCLIENTASSETIMPORT_TORVINO_INVALIDROWSBUTTON As String = "EXPORTCLIENTASSETIMPORT_TORVINO_INVALIDROWSBUTTON"
    Public Const EDITCLIENTBUTTON As String = "EDITCLIENTBUTTON"
    Public Const CLIENTASSETIMPORT_TORVINO_INVALIDIMPORTGRID_EDITCLIENTASSETIMPORT_TORVINOBUTTON As String = "CLIENTASSETIMPORT_TORVINO_INVALIDIMPORTGRID_EDITCLIENTASSETIMPORT_TORVINOBUTTON"

End Module

End Namespace
