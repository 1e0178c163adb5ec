' Declares only the tab key "Main" for this editor namespace.
Namespace AssetPreCheckIn.Editor

Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module

End Namespace
