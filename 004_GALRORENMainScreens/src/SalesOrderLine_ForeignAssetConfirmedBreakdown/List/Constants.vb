Namespace SalesOrderLine_ForeignAssetConfirmedBreakdown.List
''' <summary>
''' Module members are promoted to the enclosing namespace, so code there can use these constants
''' without naming the module.
''' </summary>
Module Constants


    ''' <summary>
    ''' TAB_GRID and GRID share the value "Grid".
    ''' </summary>
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"


    ''' <summary>
    ''' Each button constant's value is exactly its own name, as with FILTER_DATA.
    ''' </summary>
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"
    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"

End Module
End Namespace
