Namespace SalesOrderLine_RepatBreakdown.List

    ''' <summary>
    ''' The member names match those of the other Constants modules, so code that imports two of
    ''' these namespaces must qualify them to avoid an ambiguous name.
    ''' </summary>
    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        ''' <summary>
        ''' GRID and TAB_GRID are equal strings, and changing only one of them makes them differ.
        ''' </summary>
        Public Const GRID As String = "Grid"

        ''' <summary>
        ''' These are the same keys as ForeignAssetPendingBreakdown.List, plus
        ''' GRID_EDITDISPATCHORDERBUTTON.
        ''' </summary>
        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
        Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"
        Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
        Public Const GRID_EDITDISPATCHORDERBUTTON As String = "GRID_EDITDISPATCHORDERBUTTON"

    End Module

End Namespace
