' Holds the filter, grid tab and grid names and the export and grid-row edit keys for the conveyor
' asset list namespace.
Namespace ConveyorAsset.List
    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"

        Public Const TAB_GRID As String = "Grid"

        Public Const GRID As String = "Grid"

        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"


        Public Const GRID_EDITCONVEYORASSETBUTTON As String = "GRID_EDITCONVEYORASSETBUTTON"


    End Module
End Namespace
