' Supplies the filter, tab, grid and command keys of the dispatch order list screen; the tab and
' grid keys both hold "Grid".
Namespace DispatchOrder.List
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

    Public Const ADDDISPATCHORDERBUTTON As String = "ADDDISPATCHORDERBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    ''' <summary>
    ''' This key and the next differ only by the _PROCESSING part of their name and value.
    ''' </summary>
    Public Const GRID_EDITDISPATCHORDER_PROCESSINGBUTTON As String = "GRID_EDITDISPATCHORDER_PROCESSINGBUTTON"
    Public Const GRID_EDITDISPATCHORDERBUTTON As String = "GRID_EDITDISPATCHORDERBUTTON"

#End Region

End Module
End Namespace
