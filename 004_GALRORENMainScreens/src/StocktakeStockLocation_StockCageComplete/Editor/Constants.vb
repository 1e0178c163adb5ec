' Defines only the main tab key for the completed stock cage editor.
Namespace StocktakeStockLocation_StockCageComplete.Editor
Module Constants
    Public Const TAB_MAIN = "Main"
End Module
End Namespace
