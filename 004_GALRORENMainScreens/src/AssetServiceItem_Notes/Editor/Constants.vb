' Declares just the tab key "Main" for this editor.
Namespace AssetServiceItem_Notes.Editor

Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module

End Namespace
