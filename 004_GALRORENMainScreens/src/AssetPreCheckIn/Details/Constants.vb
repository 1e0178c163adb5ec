' Declares string keys for a details screen: filter data, one tab, one grid and five button keys.
Namespace AssetPreCheckIn.Details

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_ASSETPRECHECKIN As String = "AssetPreCheckIn"

    ''' <summary>
    ''' The grid value is the tab value with "Grid" appended. Each of the four button keys that
    ''' belong to this grid starts with ASSETPRECHECKINGRID_.
    ''' </summary>
    Public Const ASSETPRECHECKINGRID As String = "AssetPreCheckInGrid"

    ''' <summary>
    ''' This button key has no grid prefix, unlike the four keys below it.
    ''' </summary>
    Public Const ADDASSETPRECHECKINBUTTON As String = "ADDASSETPRECHECKINBUTTON"
    Public Const ASSETPRECHECKINGRID_ADDASSETPRECHECKINITEMBUTTON As String = "ASSETPRECHECKINGRID_ADDASSETPRECHECKINITEMBUTTON"
    Public Const ASSETPRECHECKINGRID_EDITASSETPRECHECKINBUTTON As String = "ASSETPRECHECKINGRID_EDITASSETPRECHECKINBUTTON"
    Public Const ASSETPRECHECKINGRID_DELETEBUTTON As String = "ASSETPRECHECKINGRID_DELETEBUTTON"
    Public Const ASSETPRECHECKINGRID_DELETEASSETPRECHECKINITEMBUTTON As String = "ASSETPRECHECKINGRID_DELETEASSETPRECHECKINITEMBUTTON"

End Module

End Namespace
