' Holds the single tab name "Main" for the client invoice query editor namespace.
Namespace ClientInvoiceQuery.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
