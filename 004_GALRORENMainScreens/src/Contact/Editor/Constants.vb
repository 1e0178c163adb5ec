' Holds the tab name "Main" and a MAIN_-prefixed address edit key for the contact editor
' namespace.
Namespace Contact.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"

        Public Const MAIN_EDITADDRESSBUTTON As String = "MAIN_EDITADDRESSBUTTON"
    End Module
End Namespace
