' Holds the filter, grid tab and grid names and one grid-row edit key for the client price review
' list namespace.
Namespace ClientPriceReview.List
    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"

        Public Const TAB_GRID As String = "Grid"

        Public Const GRID As String = "Grid"

        Public Const GRID_EDITCLIENTPRICEREVIEWBUTTON As String = "GRID_EDITCLIENTPRICEREVIEWBUTTON"


    End Module
End Namespace
