' Declares the keys of an import details screen that splits rows into a valid tab and an invalid
' tab, each with its own grid. It also declares commit, cancel, discard and export button keys.
Namespace SalesOrderTransferLineImport.Details

    Module Constants

        Public Const TAB_SALESORDERTRANSFERLINE_VALIDIMPORT As String = "SalesOrderTransferLine_ValidImport"
        Public Const TAB_SALESORDERTRANSFERLINE_INVALIDIMPORT As String = "SalesOrderTransferLine_InvalidImport"
        ''' <summary>
        ''' Both grid keys append "Grid" to their tab key, so "SalesOrderTransferLine_ValidImport"
        ''' becomes "SalesOrderTransferLine_ValidImportGrid".
        ''' </summary>
        Public Const SALESORDERTRANSFERLINE_VALIDIMPORTGRID As String = "SalesOrderTransferLine_ValidImportGrid"
        Public Const SALESORDERTRANSFERLINE_INVALIDIMPORTGRID As String = "SalesOrderTransferLine_InvalidImportGrid"

        Public Const COMMITIMPORTBUTTON As String = "COMMITIMPORTBUTTON"
        Public Const CANCELIMPORTBUTTON As String = "CANCELIMPORTBUTTON"
        Public Const DISCARDINVALIDROWSBUTTON As String = "DISCARDINVALIDROWSBUTTON"
        Public Const EXPORTSALESORDERTRANSFERLINE_INVALIDIMPORTBUTTON As String = "EXPORTSALESORDERTRANSFERLINE_INVALIDIMPORTBUTTON"

        Public Const EDITSALESORDERBUTTON As String = "EDITSALESORDERBUTTON"
        ''' <summary>
        ''' This key is prefixed with the invalid grid's uppercase name. Of the two grids, only that
        ''' one has a row-level edit key here.
        ''' </summary>
        Public Const SALESORDERTRANSFERLINE_INVALIDIMPORTGRID_EDITSALESORDERTRANSFERLINEIMPORTBUTTON As String = "SALESORDERTRANSFERLINE_INVALIDIMPORTGRID_EDITSALESORDERTRANSFERLINEIMPORTBUTTON"

    End Module

End Namespace
