' Holds the single tab name "Main" for the user options editor namespace.
Namespace DBUser_Options.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
