' Declares the editor's single tab key as a compile-time string constant.
Namespace RemoteServer.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
