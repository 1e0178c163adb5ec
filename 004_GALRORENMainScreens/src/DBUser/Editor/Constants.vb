' Holds the tab name "Main" and the MAIN_-prefixed signature image select and clear keys.
Namespace DBUser.Editor
    Module Constants

        Public Const TAB_MAIN As String = "Main"

        Public Const MAIN_SELECTSIGNATUREIMAGEBUTTON As String = "MAIN_SELECTSIGNATUREIMAGEBUTTON"
        Public Const MAIN_CLEARSIGNATUREIMAGEBUTTON As String = "MAIN_CLEARSIGNATUREIMAGEBUTTON"

    End Module
End Namespace
