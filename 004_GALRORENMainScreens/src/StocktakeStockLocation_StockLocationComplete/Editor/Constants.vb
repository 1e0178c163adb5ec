' Holds the single main tab key for the completed stock location editor.
Namespace StocktakeStockLocation_StockLocationComplete.Editor
Module Constants
    Public Const TAB_MAIN = "Main"

End Module
End Namespace
