' Supplies the filter, tab, grid and command keys of a detail screen for checked-in movements.
' Unlike the other detail screens, its tab and grid keys are both "Grid".
Namespace Movement_CheckedIn.Details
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

    Public Const ADDSALESORDERLINE_WORKREQBUTTON As String = "ADDSALESORDERLINE_WORKREQBUTTON"
    ''' <summary>
    ''' Three commands carry the GRID_ prefix; the add command above has none.
    ''' </summary>
    Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"
    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
    Public Const GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON As String = "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"

#End Region

End Module
End Namespace
