' Holds the single tab name "Main" for the sales order client invoice editor namespace.
Namespace ClientInvoice_SalesOrder.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
