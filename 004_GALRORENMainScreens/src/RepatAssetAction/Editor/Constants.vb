' Declares the one tab key constant for this editor screen.
Namespace RepatAssetAction.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
