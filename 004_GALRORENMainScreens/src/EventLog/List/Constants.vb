' Supplies the filter, tab and grid keys of the event log list and three commands. Each command
' carries the GRID_ prefix and repeats its constant name as its value.
Namespace EventLog.List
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

    Public Const GRID_EDITEVENTLOGBUTTON As String = "GRID_EDITEVENTLOGBUTTON"
    ''' <summary>
    ''' This key and the next add DBSCHEDULEJOB_ after the grid prefix.
    ''' </summary>
    Public Const GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON As String = "GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON"
    Public Const GRID_DBSCHEDULEJOB_RESETBUTTON As String = "GRID_DBSCHEDULEJOB_RESETBUTTON"

#End Region

End Module
End Namespace
