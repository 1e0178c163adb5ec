' Holds the single tab name "Main" for the client invoice credit line editor namespace.
Namespace ClientInvoiceCreditLine.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
