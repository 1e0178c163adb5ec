' Holds the single tab name "Main" for the client invoice group editor namespace.
Namespace ClientInvoice_ClientInvoiceGroup.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
