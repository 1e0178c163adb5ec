' Holds the main tab and file selection button keys for the template file editor.
Namespace TemplateFile.Editor
Module Constants
    Public Const TAB_MAIN = "Main"
    Public Const MAIN_SELECTFILEBUTTON = "MAIN_SELECTFILEBUTTON"
End Module
End Namespace
