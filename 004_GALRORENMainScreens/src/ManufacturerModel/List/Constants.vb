' Supplies the filter, tab, grid and single delete command keys of the model list; the tab and
' grid keys both hold "Grid".
Namespace ManufacturerModel.List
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

    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

#End Region

End Module
End Namespace
