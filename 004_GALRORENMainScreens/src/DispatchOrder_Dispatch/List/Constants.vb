' Supplies the filter, tab, grid and command keys of a dispatch order list screen; it has one
' export command and one grid command.
Namespace DispatchOrder_Dispatch.List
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

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    ''' <summary>
    ''' Its GRID_ prefix names the Grid key above; EXPORTREPORTBUTTON has no prefix.
    ''' </summary>
    Public Const GRID_EDITDISPATCHORDERBUTTON As String = "GRID_EDITDISPATCHORDERBUTTON"

#End Region

End Module
End Namespace
