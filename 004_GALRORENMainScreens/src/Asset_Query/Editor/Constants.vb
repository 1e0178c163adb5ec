' Declares the "Main" tab key and one MAIN_-prefixed button key for this editor.
Namespace Asset_Query.Editor

Module Constants

    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON As String = "MAIN_EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON"

End Module

End Namespace
