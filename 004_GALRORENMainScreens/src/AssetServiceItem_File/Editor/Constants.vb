' Declares a "Main" tab and a "Grid" grid with two button keys each. Each button key starts with
' its owner's value in upper case.
Namespace AssetServiceItem_File.Editor

Module Constants

    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDVIDEOBUTTON As String = "MAIN_ADDVIDEOBUTTON"
    Public Const MAIN_ADDPHOTOBUTTON As String = "MAIN_ADDPHOTOBUTTON"
    Public Const GRID_EXTOPENFILEBUTTON As String = "GRID_EXTOPENFILEBUTTON"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module

End Namespace
