' Holds the single tab name "Main" for the debit/credit invoice line type editor namespace.
Namespace DebitCreditInvoiceLineType.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
