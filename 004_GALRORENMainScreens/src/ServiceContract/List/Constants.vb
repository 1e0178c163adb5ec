' List screen keys: filter data, a tab and a grid both valued "Grid", add and export button keys,
' and two grid row-button keys.
Namespace ServiceContract.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const ADDSERVICECONTRACTBUTTON As String = "ADDSERVICECONTRACTBUTTON"
        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
        Public Const GRID_VIEWSERVICECONTRACTASSIGNMENTBUTTON As String = "GRID_VIEWSERVICECONTRACTASSIGNMENTBUTTON"

        Public Const GRID_EDITSERVICECONTRACTBUTTON As String = "GRID_EDITSERVICECONTRACTBUTTON"

    End Module

End Namespace
