' Declares string keys for this list's grid tab, the grid, an add button and a per-row edit
' button.
Namespace RemoteServer.List
Module Constants

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"
    Public Const ADDREMOTESERVERBUTTON As String = "ADDREMOTESERVERBUTTON"
    Public Const GRID_EDITREMOTESERVERBUTTON As String = "GRID_EDITREMOTESERVERBUTTON"

End Module
End Namespace
