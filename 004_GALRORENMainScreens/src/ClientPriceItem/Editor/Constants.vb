' Holds the single tab name "Main" for the client price item editor namespace.
Namespace ClientPriceItem.Editor
    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module
End Namespace
