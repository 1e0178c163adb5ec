' Keys a two-tab import detail screen that splits imported rows into a valid set and an invalid
' set, each set with its own grid. Its commands include commit, cancel, discard of invalid rows
' and export, and one edit command is tied to the invalid grid.
Namespace ForeignAssetActionImport.Details
Module Constants

#Region "Tabs"

    Public Const TAB_FOREIGNASSETACTION_VALIDIMPORT As String = "ForeignAssetAction_ValidImport"
    Public Const TAB_FOREIGNASSETACTION_INVALIDIMPORT As String = "ForeignAssetAction_InvalidImport"

#End Region

#Region "Grids"

    ''' <summary>
    ''' Each grid key here is its tab key with "Grid" appended.
    ''' </summary>
    Public Const FOREIGNASSETACTION_VALIDIMPORTGRID As String = "ForeignAssetAction_ValidImportGrid"
    Public Const FOREIGNASSETACTION_INVALIDIMPORTGRID As String = "ForeignAssetAction_InvalidImportGrid"

#End Region

#Region "Commands"

    Public Const COMMITIMPORTBUTTON As String = "COMMITIMPORTBUTTON"
    Public Const CANCELIMPORTBUTTON As String = "CANCELIMPORTBUTTON"
    Public Const DISCARDINVALIDROWSBUTTON As String = "DISCARDINVALIDROWSBUTTON"
    Public Const EXPORTFOREIGNASSETACTIONIMPORTBUTTON As String = "EXPORTFOREIGNASSETACTIONIMPORTBUTTON"
    ''' <summary>
    ''' The prefix names the invalid-import grid; no command is keyed to the valid grid.
    ''' </summary>
    Public Const FOREIGNASSETACTION_INVALIDIMPORTGRID_EDITFOREIGNASSETACTIONBUTTON As String = "FOREIGNASSETACTION_INVALIDIMPORTGRID_EDITFOREIGNASSETACTIONBUTTON"

#End Region

End Module
End Namespace
