' Editor keys: a Main tab key and one add-stock-cage button key.
Namespace SalesOrderLine_WorkReq.Editor

    Module Constants

        Public Const TAB_MAIN As String = "Main"

        Public Const MAIN_ADDSTOCKCAGEBUTTON As String = "MAIN_ADDSTOCKCAGEBUTTON"

    End Module

End Namespace
