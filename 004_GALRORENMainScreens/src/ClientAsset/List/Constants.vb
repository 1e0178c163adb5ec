' Declares filter, tab and grid keys; the tab and grid keys both hold "Grid".
Namespace ClientAsset.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

End Module

End Namespace
