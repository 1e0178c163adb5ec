' Declares this editor's single tab key, with the same value as the received editor's key.
Namespace PickListItem_Unexpected.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
