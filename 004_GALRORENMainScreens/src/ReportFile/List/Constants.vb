' Declares string keys for this list's filter data, its grid, a generate button and three per-row
' grid buttons.
Namespace ReportFile.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    ''' <summary>
    ''' Shares the value Grid with GRID below, so the two keys compare equal as strings.
    ''' </summary>
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GENERATEREPORTFILESBUTTON As String = "GENERATEREPORTFILESBUTTON"

    Public Const GRID_VIEWFILEBUTTON As String = "GRID_VIEWFILEBUTTON"
    Public Const GRID_REMOVEFILEBUTTON As String = "GRID_REMOVEFILEBUTTON"
    Public Const GRID_RESETINACTIVEREPORTBUTTON As String = "GRID_RESETINACTIVEREPORTBUTTON"

End Module
End Namespace
