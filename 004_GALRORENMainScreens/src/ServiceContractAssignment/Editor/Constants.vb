' Holds a single string key, Main, for this editor's main tab.
Namespace ServiceContractAssignment.Editor

    Module Constants

        Public Const TAB_MAIN As String = "Main"

    End Module

End Namespace
