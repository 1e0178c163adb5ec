' Holds a display title and the grid select-button key for the client invoice selector namespace.
Namespace ClientInvoice.Selector
    Module Constants

        Public Const SILO_TITLE As String = "Select Client Invoice Selection"

        Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"

    End Module
End Namespace
