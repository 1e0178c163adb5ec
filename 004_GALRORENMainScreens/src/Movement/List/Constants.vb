' Supplies the filter, tab, grid and command keys of the movement list; the tab and grid keys both
' hold "Grid".
Namespace Movement.List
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

    Public Const EXPORTMOVEMENTREPORTBUTTON As String = "EXPORTMOVEMENTREPORTBUTTON"
    ''' <summary>
    ''' The two GRID_ commands carry the Grid key's name; the export command has none.
    ''' </summary>
    Public Const GRID_EDITSTOCKTAKEBUTTON As String = "GRID_EDITSTOCKTAKEBUTTON"
    Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"

#End Region

End Module
End Namespace
