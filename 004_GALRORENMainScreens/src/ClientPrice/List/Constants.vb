' Holds the filter, grid tab and grid names, plus the toolbar and grid-row button keys, for the
' client price list namespace.
Namespace ClientPrice.List
    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"

        Public Const TAB_GRID As String = "Grid"

        Public Const GRID As String = "Grid"

        ''' <summary>
        ''' ADDCLIENTPRICEBUTTON and GRID_ADDCLIENTPRICEBUTTON are separate values. Only the GRID_
        ''' prefix tells the toolbar key from the grid-row key.
        ''' </summary>
        Public Const ADDCLIENTPRICEBUTTON As String = "ADDCLIENTPRICEBUTTON"
        Public Const ADDCLIENTPRICEITEMBUTTON As String = "ADDCLIENTPRICEITEMBUTTON"
        Public Const EXPORTTOEXCELBUTTON As String = "EXPORTTOEXCELBUTTON"

        Public Const GRID_ADDCLIENTPRICEBUTTON As String = "GRID_ADDCLIENTPRICEBUTTON"
        Public Const GRID_EDITCLIENTPRICEBUTTON As String = "GRID_EDITCLIENTPRICEBUTTON"

    End Module
End Namespace
