' Declares the main tab key and one add stock location button key.
Namespace SalesOrderLine_DispatchOrderProcessing.Editor
Module Constants

    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_ADDSTOCKLOCATIONBUTTON As String = "MAIN_ADDSTOCKLOCATIONBUTTON"

End Module
End Namespace
