' Declares the one tab key string constant for this editor.
Namespace PickListItem_Received.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
