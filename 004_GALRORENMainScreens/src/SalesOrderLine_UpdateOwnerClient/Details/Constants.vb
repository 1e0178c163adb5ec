' Keys for a details screen with a Main tab, a grid and a select-all button key.
Namespace SalesOrderLine_UpdateOwnerClient.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_MAIN As String = "Main"
        Public Const GRID = "Grid"

        Public Const MAIN_SELECTALLBUTTON = "MAIN_SELECTALLBUTTON"

    End Module

End Namespace
