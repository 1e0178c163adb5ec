' Holds the single tab name "Main" for the manual client invoice editor namespace.
Namespace ClientInvoice_Manual.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
