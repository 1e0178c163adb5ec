' Holds the single tab name "Main" for the client price review editor namespace.
Namespace ClientPriceReview.Editor
    Module Constants


        Public Const TAB_MAIN As String = "Main"

    End Module
End Namespace
