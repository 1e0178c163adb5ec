' Defines filter, tab, grid and button string keys, and each button value repeats its constant
' name.
Namespace StockLocation_AssignDispatchLoad.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_MAIN As String = "Main"
        Public Const GRID As String = "Grid"

        Public Const EDITDISPATCHLOADBUTTON As String = "EDITDISPATCHLOADBUTTON"
        ''' <summary>
        ''' The MAIN_ and GRID_ prefixes tie a button by name to the Main tab or the Grid key.
        ''' </summary>
        Public Const MAIN_ASSIGNALLBUTTON As String = "MAIN_ASSIGNALLBUTTON"
        Public Const GRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON As String = "GRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON"

    End Module

End Namespace
