' Declares tab and grid keys that both hold "Grid", and one delete button key.
Namespace AssetType.List

Module Constants

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module

End Namespace
