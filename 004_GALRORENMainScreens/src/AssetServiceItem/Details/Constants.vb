' Declares keys for a details screen: filter data, a "Main" tab, a "Grid" grid and four button
' keys.
Namespace AssetServiceItem.Details

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"

    Public Const EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON As String = "EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON"
    Public Const EDITASSETSERVICEITEMBUTTON As String = "EDITASSETSERVICEITEMBUTTON"
    Public Const ADDASSET_QUERYBUTTON As String = "ADDASSET_QUERYBUTTON"
    ''' <summary>
    ''' This is the only button key here with the GRID_ prefix. The other three have no tab or grid
    ''' prefix.
    ''' </summary>
    Public Const GRID_EDITASSETSERVICEITEM_FILEBUTTON As String = "GRID_EDITASSETSERVICEITEM_FILEBUTTON"

End Module

End Namespace
