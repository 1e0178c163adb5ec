' Holds the filter, grid tab and grid names and one grid-row edit key for the role security list
' namespace.
Namespace DBUserRoleSecurity.List
    Module Constants


        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"
        Public Const GRID_EDITDBUSERROLESECURITYBUTTON As String = "GRID_EDITDBUSERROLESECURITYBUTTON"
    End Module
End Namespace
