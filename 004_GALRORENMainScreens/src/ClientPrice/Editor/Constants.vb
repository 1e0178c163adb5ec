' Holds the single tab name "Main" for the client price editor namespace.
Namespace ClientPrice.Editor
    Module Constants


        Public Const TAB_MAIN As String = "Main"


    End Module
End Namespace
