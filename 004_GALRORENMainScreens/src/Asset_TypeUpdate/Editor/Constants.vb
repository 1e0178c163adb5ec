' Declares a single constant, the tab key "Main", for this editor.
Namespace Asset_TypeUpdate.Editor

Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module

End Namespace
