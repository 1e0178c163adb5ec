' Supplies the filter, tab, grid and single command keys of the error log list; the tab and grid
' keys both hold "Grid".
Namespace ErrorLog.List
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

    Public Const GRID_EDITERRORLOGBUTTON As String = "GRID_EDITERRORLOGBUTTON"

#End Region

End Module
End Namespace
