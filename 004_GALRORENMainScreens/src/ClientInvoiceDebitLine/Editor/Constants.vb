' Holds the single tab name "Main" for the client invoice debit line editor namespace.
Namespace ClientInvoiceDebitLine.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
