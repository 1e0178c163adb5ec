' Declares the main tab key and four MAIN_ button keys whose names and values match the check-in
' editor's.
Namespace SalesOrderLine_CheckInPhoto.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_ADDPHOTOBUTTON As String = "MAIN_ADDPHOTOBUTTON"
    Public Const MAIN_CLEARPHOTOBUTTON As String = "MAIN_CLEARPHOTOBUTTON"
    Public Const MAIN_VIEWPHOTOBUTTON As String = "MAIN_VIEWPHOTOBUTTON"
    Public Const MAIN_ADDSTOCKCAGEBUTTON As String = "MAIN_ADDSTOCKCAGEBUTTON"

End Module
End Namespace
