' Editor keys: only the Main tab key, valued "Main".
Namespace ServiceContract.Editor

    Module Constants

        Public Const TAB_MAIN As String = "Main"

    End Module

End Namespace
