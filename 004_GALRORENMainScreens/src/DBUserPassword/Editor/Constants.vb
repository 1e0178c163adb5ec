' Holds the single tab name "Main" for the user password editor namespace.
Namespace DBUserPassword.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
