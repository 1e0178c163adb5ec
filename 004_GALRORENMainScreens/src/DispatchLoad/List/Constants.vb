' Supplies the filter, tab, grid and command keys of the dispatch load list screen; each command
' key's text is the same as its constant's name.
Namespace DispatchLoad.List
Module Constants

#Region "Filters"

    Public Const FILTER_DATA As String = "FILTER_DATA"

#End Region

#Region "Tabs"

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region "Grids"

    ''' <summary>
    ''' Has the same value, "Grid", as TAB_GRID, so a tab key and a grid key compared as text would
    ''' be equal.
    ''' </summary>
    Public Const GRID As String = "Grid"

#End Region

#Region "Commands"

    Public Const ADDDISPATCHLOADBUTTON As String = "ADDDISPATCHLOADBUTTON"
    Public Const EXPORTDISPATCHLOADBUTTON As String = "EXPORTDISPATCHLOADBUTTON"
    ''' <summary>
    ''' The GRID_ prefix puts the Grid key's name on these three commands; the two keys above have
    ''' no prefix.
    ''' </summary>
    Public Const GRID_EDITDISPATCHLOADBUTTON As String = "GRID_EDITDISPATCHLOADBUTTON"
    Public Const GRID_EDITSTOCKLOCATION_ASSIGNDISPATCHLOADBUTTON As String = "GRID_EDITSTOCKLOCATION_ASSIGNDISPATCHLOADBUTTON"
    Public Const GRID_DISPATCHBUTTON As String = "GRID_DISPATCHBUTTON"

#End Region

End Module
End Namespace
