' Holds the grid tab and grid keys for the title list, and both are "Grid".
Namespace Title.List
Module Constants
    Public Const TAB_GRID = "Grid"
    Public Const GRID = "Grid"
End Module
End Namespace
