' Declares string keys for a list screen: filter data, a tab and a grid that both hold "Grid", and
' three button keys whose values match their constant names.
Namespace AssetModel.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EXPORTTOEXCELBUTTON As String = "EXPORTTOEXCELBUTTON"
    Public Const GRID_VIEWMANUFACTURERMODELBUTTON As String = "GRID_VIEWMANUFACTURERMODELBUTTON"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module

End Namespace
