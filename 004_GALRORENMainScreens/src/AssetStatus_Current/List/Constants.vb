' Declares list screen keys: filter data, tab and grid keys that both hold "Grid", two button
' keys, and a carriage-return line-feed separator.
Namespace AssetStatus_Current.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_VIEWASSETBUTTON As String = "GRID_VIEWASSETBUTTON"
    ''' <summary>Joins the validation messages shown together (BusinessLogic).</summary>
    Public Const NEW_LINE As String = vbCrLf

End Module

End Namespace
