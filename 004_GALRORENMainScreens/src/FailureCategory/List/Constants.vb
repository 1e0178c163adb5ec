' Supplies the filter, tab, grid and command keys of the failure category list; the tab and grid
' keys both hold "Grid".
Namespace FailureCategory.List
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

    Public Const ADDFAILURECATEGORYBUTTON As String = "ADDFAILURECATEGORYBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    ''' <summary>
    ''' Only this command has the GRID_ prefix; the add and export keys have none.
    ''' </summary>
    Public Const GRID_EDITFAILURECATEGORYBUTTON As String = "GRID_EDITFAILURECATEGORYBUTTON"

#End Region

End Module
End Namespace
