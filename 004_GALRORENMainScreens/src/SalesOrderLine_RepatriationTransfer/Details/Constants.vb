Namespace SalesOrderLine_RepatriationTransfer.Details

    ''' <summary>
    ''' These keys are identical to SalesOrderLine_ServiceContractTransfer.Details.
    ''' EDITSALESORDERBUTTON and GRID_EDITSALESORDERBUTTON differ only by prefix.
    ''' </summary>
    Module Constants

        ''' <summary>
        ''' Each value here spells its own constant's name, except TAB_MAIN and GRID. Renaming a
        ''' constant therefore leaves its string, and anything keyed on that string, unchanged.
        ''' </summary>
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_MAIN As String = "Main"
        ''' <summary>
        ''' Unlike the list modules, this one has no TAB_GRID, so GRID is the only "Grid" value and
        ''' sits next to the "Main" tab.
        ''' </summary>
        Public Const GRID As String = "Grid"
        Public Const EDITSALESORDERBUTTON As String = "EDITSALESORDERBUTTON"
        Public Const MAIN_SALESORDERTRANSFERLINE_ADDALLBUTTON As String = "MAIN_SALESORDERTRANSFERLINE_ADDALLBUTTON"
        Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"
        Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
        Public Const GRID_EDITSALESORDER_TRANSFERBUTTON As String = "GRID_EDITSALESORDER_TRANSFERBUTTON"

    End Module

End Namespace
