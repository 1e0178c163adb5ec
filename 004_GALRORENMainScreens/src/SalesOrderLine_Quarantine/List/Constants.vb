Namespace SalesOrderLine_Quarantine.List

    ''' <summary>
    ''' Because this is a Module, its members can be used by bare name wherever this namespace is in
    ''' scope. As Const strings, their values are copied into each place that uses them at compile
    ''' time.
    ''' </summary>
    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        ''' <summary>
        ''' GRID holds the same text as TAB_GRID, so the two compare equal.
        ''' </summary>
        Public Const GRID As String = "Grid"

        ''' <summary>
        ''' CALCSUGGESTEDSERVICECONTRACTBUTTON has no prefix. The four GRID_ keys come in add/remove
        ''' pairs.
        ''' </summary>
        Public Const CALCSUGGESTEDSERVICECONTRACTBUTTON As String = "CALCSUGGESTEDSERVICECONTRACTBUTTON"
        Public Const GRID_ADDQUARANTINEADDSALESORDERBUTTON As String = "GRID_ADDQUARANTINEADDSALESORDERBUTTON"
        Public Const GRID_ADDQUARANTINEREMOVESALESORDERBUTTON As String = "GRID_ADDQUARANTINEREMOVESALESORDERBUTTON"
        Public Const GRID_EDITSALESORDER_QUARANTINEADDBUTTON As String = "GRID_EDITSALESORDER_QUARANTINEADDBUTTON"
        Public Const GRID_EDITSALESORDER_QUARANTINEREMOVEBUTTON As String = "GRID_EDITSALESORDER_QUARANTINEREMOVEBUTTON"

    End Module

End Namespace
