' Declares filter, tab and grid keys plus two button keys whose values equal their constant names.
Namespace ClientAsset_Summary.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EDITEXCELIMPORT_CLIENTASSETIMPORT_TORVINOBUTTON As String = "EDITEXCELIMPORT_CLIENTASSETIMPORT_TORVINOBUTTON"
    Public Const EDITCLIENTASSETIMPORT_TORVINOBUTTON As String = "EDITCLIENTASSETIMPORT_TORVINOBUTTON"

End Module

End Namespace
