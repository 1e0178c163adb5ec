' Holds the filter and grid names and the grid-row add and view keys for the full client price
' review list namespace.
Namespace ClientPriceReview_FullList.List
    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"

        Public Const TAB_GRID As String = "Grid"

        Public Const GRID As String = "Grid"

        Public Const GRID_ADDCLIENTPRICEREVIEWBUTTON As String = "GRID_ADDCLIENTPRICEREVIEWBUTTON"
        Public Const GRID_VIEWCLIENTPRICEREVIEWBUTTON As String = "GRID_VIEWCLIENTPRICEREVIEWBUTTON"

        ''' <summary>
        ''' This has the same value as GRID_VIEWCLIENTPRICEBUTTON in ClientInvoiceLine_Summary.List.
        ''' </summary>
        Public Const GRID_VIEWCLIENTPRICEBUTTON As String = "GRID_VIEWCLIENTPRICEBUTTON"


    End Module
End Namespace
