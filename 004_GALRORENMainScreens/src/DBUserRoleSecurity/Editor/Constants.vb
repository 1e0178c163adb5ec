' Holds the single tab name "Main" for the role security editor namespace.
Namespace DBUserRoleSecurity.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
