' Defines string keys for a filter, a main tab, a grid and its buttons. The module has no access
' modifier, so VB makes it Friend, and its Public constants are visible only inside this assembly.
Namespace ServiceContractAssignment.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_MAIN As String = "Main"
        Public Const GRID As String = "Grid"

        Public Const ADDSERVICECONTRACTASSIGNMENTBUTTON As String = "ADDSERVICECONTRACTASSIGNMENTBUTTON"
        Public Const CALCSUGGESTEDSERVICECONTRACTBUTTON As String = "CALCSUGGESTEDSERVICECONTRACTBUTTON"

        ''' <summary>
        ''' Keys prefixed GRID_ carry the grid key's name in upper case; their values repeat the
        ''' constant names, unlike the mixed-case Grid value.
        ''' </summary>
        Public Const GRID_EDITSERVICECONTRACTBUTTON As String = "GRID_EDITSERVICECONTRACTBUTTON"
        Public Const GRID_EDITSERVICECONTRACTASSIGNMENTBUTTON As String = "GRID_EDITSERVICECONTRACTASSIGNMENTBUTTON"
        Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

    End Module

End Namespace
