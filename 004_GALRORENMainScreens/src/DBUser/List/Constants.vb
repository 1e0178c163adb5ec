' Holds the filter, grid tab and grid names, plus toolbar and grid-row keys for the database user
' list namespace.
Namespace DBUser.List
    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"

        Public Const TAB_GRID As String = "Grid"

        Public Const GRID As String = "Grid"

        Public Const ADDDBUSERBUTTON As String = "ADDDBUSERBUTTON"
        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

        ''' <summary>
        ''' Grid-row keys start with the upper-cased GRID value, "GRID", followed by an underscore.
        ''' </summary>
        Public Const GRID_EDITDBUSERBUTTON As String = "GRID_EDITDBUSERBUTTON"
        Public Const GRID_EMAILVERIFYREQUESTBUTTON As String = "GRID_EMAILVERIFYREQUESTBUTTON"
        Public Const GRID_RESETPASSWORDBUTTON As String = "GRID_RESETPASSWORDBUTTON"

    End Module
End Namespace
