' Holds keys for the template file list, covering its grid tab, its grid, and the add, download,
' view and edit buttons.
Namespace TemplateFile.List
Module Constants
    Public Const TAB_GRID = "Grid"
    Public Const GRID = "Grid"

    Public Const ADDTEMPLATEFILEBUTTON = "ADDTEMPLATEFILEBUTTON"
    Public Const GRID_DOWNLOADFILEBUTTON = "GRID_DOWNLOADFILEBUTTON"
    Public Const GRID_VIEWFILEBUTTON = "GRID_VIEWFILEBUTTON"
    Public Const GRID_EDITTEMPLATEFILEBUTTON = "GRID_EDITTEMPLATEFILEBUTTON"
End Module
End Namespace
