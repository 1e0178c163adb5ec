' Holds the string keys for the stocktake asset editor's main tab and its stock location and photo
' buttons.
Namespace StocktakeAsset.Editor
Module Constants
    Public Const TAB_MAIN = "Main"
    Public Const MAIN_ADDSTOCKLOCATIONBUTTON = "MAIN_ADDSTOCKLOCATIONBUTTON"
    Public Const MAIN_ADDPHOTOBUTTON = "MAIN_ADDPHOTOBUTTON"
    Public Const MAIN_VIEWPHOTOBUTTON = "MAIN_VIEWPHOTOBUTTON"
End Module
End Namespace
