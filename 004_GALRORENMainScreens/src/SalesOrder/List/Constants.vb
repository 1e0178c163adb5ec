' Declares string keys for filter data, the grid, add and export buttons, and two per-row edit
' buttons.
Namespace SalesOrder.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"
    
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

      Public Const ADDSALESORDERBUTTON As String = "ADDSALESORDERBUTTON"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    ''' <summary>
    ''' Differs from the next key only by its _DELIVERY part, so the two values must stay distinct.
    ''' </summary>
    Public Const GRID_EDITSALESORDER_DELIVERYBUTTON As String = "GRID_EDITSALESORDER_DELIVERYBUTTON"
    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"

End Module
End Namespace
