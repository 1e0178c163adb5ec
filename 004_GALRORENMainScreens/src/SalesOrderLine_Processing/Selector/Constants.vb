' SILO_TITLE is display text, not a key. GRID_SELECTBUTTON is the only button key here.
Namespace SalesOrderLine_Processing.Selector

    Module Constants

        Public Const SILO_TITLE As String = "Consignment Asset for Processing Selection"
        Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"

    End Module

End Namespace
