' Supplies the tab, grid and single delete command keys of the haulier list, with no filter key.
Namespace Haulier.List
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
