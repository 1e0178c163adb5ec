' Collects the filter, tab and grid keys and four button keys for a list screen, all as
' compile-time string constants.
Namespace SalesOrderLine_MoreWorkReq.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        ''' <summary>
        ''' Each button key holds its own uppercase name as text, so a comparison against a received
        ''' key has to use exactly these strings.
        ''' </summary>
        Public Const ADDSALESORDERLINE_WORKREQBUTTON As String = "ADDSALESORDERLINE_WORKREQBUTTON"
        Public Const EXPORTTOEXCELBUTTON As String = "EXPORTTOEXCELBUTTON"
        Public Const GRID_EDITSALESORDERLINE_WORKREQBUTTON As String = "GRID_EDITSALESORDERLINE_WORKREQBUTTON"
        Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"

    End Module

End Namespace
