' Defines only the main tab key for the stock cage editor.
Namespace StocktakeStockLocation_StockCage.Editor
Module Constants
    Public Const TAB_MAIN = "Main"
End Module
End Namespace
