' Declares this editor's only tab key as a string constant.
Namespace SalesOrder.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
