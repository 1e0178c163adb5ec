' Keys for a details screen with one grid and a single grid assign-button key. TAB_GRID and GRID
' hold the same value.
Namespace SalesOrderLine_ServiceContractReq.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"
        Public Const GRID_SERVICECONTRACTASSIGNBUTTON As String = "GRID_SERVICECONTRACTASSIGNBUTTON"

    End Module

End Namespace
