' Holds the one main tab key for this handling unit editor.
Namespace StocktakeStockLocation_HandlingUnit.Editor
Module Constants
    Public Const TAB_MAIN = "Main"
End Module
End Namespace
