' Supplies the tab, grid and single delete command keys of the manufacturer list, with no filter
' key.
Namespace Manufacturer.List
Module Constants

#Region "Tabs"

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region "Grids"

    Public Const GRID As String = "Grid"

#End Region

#Region "Commands"

    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

#End Region

End Module
End Namespace
