' Keys a dispatch order detail screen with a Main tab and a processed-movement tab, a filter key,
' two grids and five commands. The generic "Grid" grid key has no tab of the same name.
Namespace DispatchOrder_Processing.Details
Module Constants

#Region "Filters"

    Public Const FILTER_DATA As String = "FILTER_DATA"

#End Region

#Region "Tabs"

    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_MOVEMENT_DISPATCHORDERPROCESSED As String = "Movement_DispatchOrderProcessed"

#End Region

#Region "Grids"

    ''' <summary>
    ''' GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON below uses this key's name as its prefix.
    ''' </summary>
    Public Const GRID As String = "Grid"
    ''' <summary>
    ''' This key is the Movement_DispatchOrderProcessed tab key with "Grid" appended.
    ''' </summary>
    Public Const MOVEMENT_DISPATCHORDERPROCESSEDGRID As String = "Movement_DispatchOrderProcessedGrid"

#End Region

#Region "Commands"

    Public Const ADDSALESORDERLINE_DISPATCHORDERPROCESSINGBUTTON As String = "ADDSALESORDERLINE_DISPATCHORDERPROCESSINGBUTTON"
    Public Const ADDSTOCKLOCATION_DISPATCHORDERPROCESSINGBUTTON As String = "ADDSTOCKLOCATION_DISPATCHORDERPROCESSINGBUTTON"
    Public Const EMPTYSTOCKCAGEBUTTON As String = "EMPTYSTOCKCAGEBUTTON"
    Public Const GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON As String = "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
    ''' <summary>
    ''' The prefix of this key names the processed-movement grid.
    ''' </summary>
    Public Const MOVEMENT_DISPATCHORDERPROCESSEDGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON As String = "MOVEMENT_DISPATCHORDERPROCESSEDGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON"

#End Region

End Module
End Namespace
