' Holds the tab name "Main" and a MAIN_-prefixed clear-list-box button key for the statement
' approved editor namespace.
Namespace ClientInvoice_StatementApproved.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"

        Public Const MAIN_CLEARLISTBOXBUTTON As String = "MAIN_CLEARLISTBOXBUTTON"

    End Module
End Namespace
