' Holds the single main tab key for the stocktake item editor.
Namespace StocktakeItem.Editor
Module Constants
    Public Const TAB_MAIN = "Main"
End Module
End Namespace
