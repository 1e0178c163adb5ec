' Declares keys for two import tabs, valid and invalid, each with its own grid, along with import
' action buttons and one button on the invalid grid's rows. The tab and grid keys use mixed case,
' while every button key is upper case.
Namespace SalesOrderLineImport.Details
Module Constants

    Public Const TAB_SALESORDERLINE_VALIDIMPORT As String = "SalesOrderLine_ValidImport"
    Public Const TAB_SALESORDERLINE_INVALIDIMPORT As String = "SalesOrderLine_InvalidImport"

    Public Const SALESORDERLINE_VALIDIMPORTGRID As String = "SalesOrderLine_ValidImportGrid"
    Public Const SALESORDERLINE_INVALIDIMPORTGRID As String = "SalesOrderLine_InvalidImportGrid"

    Public Const COMMITIMPORTBUTTON As String = "COMMITIMPORTBUTTON"
    Public Const CANCELIMPORTBUTTON As String = "CANCELIMPORTBUTTON"
    Public Const DISCARDINVALIDROWSBUTTON As String = "DISCARDINVALIDROWSBUTTON"
    Public Const EXPORTSALESORDERLINEIMPORTBUTTON As String = "EXPORTSALESORDERLINEIMPORTBUTTON"
    Public Const EDITSALESORDERBUTTON As String = "EDITSALESORDERBUTTON"

    ''' <summary>
    ''' Its value is the invalid grid key in upper case, then an underscore, then the button name,
    ''' so it does not equal a plain join of the mixed-case grid key.
    ''' </summary>
    Public Const SALESORDERLINE_INVALIDIMPORTGRID_EDITSALESORDERLINEIMPORTBUTTON As String = "SALESORDERLINE_INVALIDIMPORTGRID_EDITSALESORDERLINEIMPORTBUTTON"

End Module
End Namespace
