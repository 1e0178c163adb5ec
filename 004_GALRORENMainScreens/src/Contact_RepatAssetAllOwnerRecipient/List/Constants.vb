' Holds the grid tab and grid names, both "Grid", and a grid-row edit key.
Namespace Contact_RepatAssetAllOwnerRecipient.List
    Module Constants
        Public Const TAB_GRID As String = "Grid"

        Public Const GRID As String = "Grid"

        Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    End Module
End Namespace
