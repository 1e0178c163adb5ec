' Declares one constant, the tab key "Main", for this editor screen.
Namespace AssetCheckIn.Editor

Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module

End Namespace
