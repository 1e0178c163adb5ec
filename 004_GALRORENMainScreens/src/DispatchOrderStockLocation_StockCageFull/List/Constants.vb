' Supplies the filter, tab, grid and command keys of a list screen whose tab and grid keys both
' hold "Grid".
Namespace DispatchOrderStockLocation_StockCageFull.List
Module Constants

#Region "Filters"

    Public Const FILTER_DATA As String = "FILTER_DATA"

#End Region

#Region "Tabs"

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region "Grids"

    Public Const GRID As String = "Grid"

#End Region

#Region "Commands"

    Public Const EXPORTTOEXCELBUTTON As String = "EXPORTTOEXCELBUTTON"
    ''' <summary>
    ''' The two GRID_ keys differ only by _PROCESSING, and both carry the Grid key's name as their
    ''' prefix.
    ''' </summary>
    Public Const GRID_EDITDISPATCHORDER_PROCESSINGBUTTON As String = "GRID_EDITDISPATCHORDER_PROCESSINGBUTTON"
    Public Const GRID_EDITDISPATCHORDERBUTTON As String = "GRID_EDITDISPATCHORDERBUTTON"

#End Region

End Module
End Namespace
