' Declares list screen keys: filter data, a tab and a grid that both hold "Grid", a second grid
' name and two button keys.
Namespace AssetPreCheckInItem_Full.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    ''' <summary>
    ''' Its value is mixed case, unlike the upper-case button keys, and it names a grid separate
    ''' from GRID.
    ''' </summary>
    Public Const ASSETPRECHECKINITEM_EXPORTGRID As String = "AssetPreCheckInItem_ExportGrid"

    Public Const EXPORTTOEXCELBUTTON As String = "EXPORTTOEXCELBUTTON"
    Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"

End Module

End Namespace
