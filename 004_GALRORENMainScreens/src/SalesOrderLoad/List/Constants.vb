' List screen keys: filter data, a tab and a grid that are both "Grid", and button keys for
' adding, exporting and editing from the grid.
Namespace SalesOrderLoad.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const ADDSALESORDERLOADBUTTON As String = "ADDSALESORDERLOADBUTTON"
        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
        Public Const GRID_EDITSALESORDERLOADBUTTON As String = "GRID_EDITSALESORDERLOADBUTTON"

    End Module

End Namespace
