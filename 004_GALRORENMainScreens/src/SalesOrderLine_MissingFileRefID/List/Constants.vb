' Keys for a list screen. The tab and grid keys both resolve to "Grid", and the button key repeats
' its own name.
Namespace SalesOrderLine_MissingFileRefID.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"
        Public Const ADDSALESORDERLINE_CHECKINPHOTOBUTTON As String = "ADDSALESORDERLINE_CHECKINPHOTOBUTTON"

    End Module

End Namespace
