' Supplies the filter, tab, grid and command keys of the pick list list screen; the tab and grid
' keys both hold "Grid".
Namespace PickList.List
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

    Public Const ADDPICKLISTBUTTON As String = "ADDPICKLISTBUTTON"
    Public Const EXPORTPICKLISTLISTBUTTON As String = "EXPORTPICKLISTLISTBUTTON"
    ''' <summary>
    ''' Only this command has the GRID_ prefix.
    ''' </summary>
    Public Const GRID_EDITPICKLISTBUTTON As String = "GRID_EDITPICKLISTBUTTON"

#End Region

End Module
End Namespace
