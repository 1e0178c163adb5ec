' Supplies the tab, grid and two command keys of this list; it has no filter key, and the tab and
' grid keys both hold "Grid".
Namespace InvoiceLineType.List
Module Constants

#Region "Tabs"

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region "Grids"

    Public Const GRID As String = "Grid"

#End Region

#Region "Commands"

    Public Const EXPORTTOEXCELBUTTON As String = "EXPORTTOEXCELBUTTON"
    Public Const GRID_EDITINVOICELINETYPEBUTTON As String = "GRID_EDITINVOICELINETYPEBUTTON"

#End Region

End Module
End Namespace
