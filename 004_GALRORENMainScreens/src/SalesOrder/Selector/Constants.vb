' Holds a display title text and the key of a per-row select button.
Namespace SalesOrder.Selector
Module Constants

    Public Const SILO_TITLE As String = "Select Consignment Order Selection"

    Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"

End Module
End Namespace
