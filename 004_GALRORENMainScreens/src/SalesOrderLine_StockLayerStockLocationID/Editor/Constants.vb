' Editor keys: only the Main tab and one button key on it.
Namespace SalesOrderLine_StockLayerStockLocationID.Editor

    Module Constants

        Public Const TAB_MAIN As String = "Main"

        Public Const MAIN_ADDSTOCKCAGEBUTTON As String = "MAIN_ADDSTOCKCAGEBUTTON"

    End Module

End Namespace
