' SILO_TITLE is display text, and GRID_SELECTBUTTON is the grid's select key.
Namespace SalesOrderLoad.Selector

    Module Constants

        Public Const SILO_TITLE As String = "Select Consignment Load Selection"
        Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"

    End Module

End Namespace
