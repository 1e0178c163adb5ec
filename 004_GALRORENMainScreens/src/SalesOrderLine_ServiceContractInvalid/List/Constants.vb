' Holds the keys for a list screen with one grid. There is a calculate button key at screen level
' and two grid button keys, one for editing and one for adding.
Namespace SalesOrderLine_ServiceContractInvalid.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const CALCSUGGESTEDSERVICECONTRACTBUTTON As String = "CALCSUGGESTEDSERVICECONTRACTBUTTON"
        Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
        Public Const GRID_ADDSALESORDERBUTTON As String = "GRID_ADDSALESORDERBUTTON"

    End Module

End Namespace
