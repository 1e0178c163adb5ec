' Editor keys: only the Main tab key is declared.
Namespace SalesOrder_Add.Editor

    Module Constants

        Public Const TAB_MAIN As String = "Main"

    End Module

End Namespace
