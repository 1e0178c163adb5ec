' Holds the filter, main tab and grid names and a grid-row delete key for the client price details
' namespace.
Namespace ClientPrice.Details
    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"

        Public Const TAB_MAIN As String = "Main"

        Public Const GRID As String = "Grid"

        Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"


    End Module
End Namespace
