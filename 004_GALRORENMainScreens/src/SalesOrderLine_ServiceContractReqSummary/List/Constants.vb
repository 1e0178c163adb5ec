' Filter, tab and grid keys for a list screen, plus one grid button key whose value matches its
' name exactly.
Namespace SalesOrderLine_ServiceContractReqSummary.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"
        Public Const GRID_VIEWSALESORDERLINE_SERVICECONTRACTREQBUTTON As String = "GRID_VIEWSALESORDERLINE_SERVICECONTRACTREQBUTTON"

    End Module

End Namespace
