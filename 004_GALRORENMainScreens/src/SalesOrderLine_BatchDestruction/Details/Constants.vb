' Declares keys for filter data, a main tab, a grid, a destroy-all button and three per-row grid
' buttons.
Namespace SalesOrderLine_BatchDestruction.Details
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    ''' <summary>
    ''' Carries the MAIN_ prefix like the tab, unlike the GRID_ row buttons below.
    ''' </summary>
    Public Const MAIN_SALESORDERLINE_DESTROYALLBUTTON As String = "MAIN_SALESORDERLINE_DESTROYALLBUTTON"

    Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"
    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
   
    Public Const GRID_UNDOAPPROVEDESTRUCTIONBUTTON As String = "GRID_UNDOAPPROVEDESTRUCTIONBUTTON"

   End Module
End Namespace
