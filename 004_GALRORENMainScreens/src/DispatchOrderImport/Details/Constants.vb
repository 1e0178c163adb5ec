' Keys a two-tab import detail screen whose tabs split imported dispatch order rows into a valid
' set and an invalid set, each set with its own grid. Its commands include commit, cancel, discard
' of invalid rows, export and edit.
Namespace DispatchOrderImport.Details
Module Constants

#Region "Tabs"

    Public Const TAB_DISPATCHORDER_VALIDIMPORT As String = "DispatchOrder_ValidImport"
    Public Const TAB_DISPATCHORDER_INVALIDIMPORT As String = "DispatchOrder_InvalidImport"

#End Region

#Region "Grids"

    ''' <summary>
    ''' Each grid key here is its tab key with "Grid" appended.
    ''' </summary>
    Public Const DISPATCHORDER_VALIDIMPORTGRID As String = "DispatchOrder_ValidImportGrid"
    Public Const DISPATCHORDER_INVALIDIMPORTGRID As String = "DispatchOrder_InvalidImportGrid"

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each command value repeats its constant's name; only the last key has a grid prefix, and it
    ''' names the invalid-import grid.
    ''' </summary>
    Public Const COMMITIMPORTBUTTON As String = "COMMITIMPORTBUTTON"
    Public Const CANCELIMPORTBUTTON As String = "CANCELIMPORTBUTTON"
    Public Const DISCARDINVALIDROWSBUTTON As String = "DISCARDINVALIDROWSBUTTON"
    Public Const EXPORTDISPATCHORDERIMPORTBUTTON As String = "EXPORTDISPATCHORDERIMPORTBUTTON"
    Public Const EDITDISPATCHORDERBUTTON As String = "EDITDISPATCHORDERBUTTON"
    Public Const DISPATCHORDER_INVALIDIMPORTGRID_EDITDISPATCHORDERIMPORTBUTTON As String = "DISPATCHORDER_INVALIDIMPORTGRID_EDITDISPATCHORDERIMPORTBUTTON"

#End Region

End Module
End Namespace
