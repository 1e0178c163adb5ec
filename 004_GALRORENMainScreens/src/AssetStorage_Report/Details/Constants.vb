' Declares keys for a details screen with two tabs, each paired with a grid, plus filter data and
' three button keys.
Namespace AssetStorage_Report.Details

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_ASSETSTORAGE As String = "AssetStorage"
    Public Const TAB_ASSETSTORAGE_SUMMARY As String = "AssetStorage_Summary"

    ''' <summary>
    ''' Each grid value is its tab value with "Grid" appended, so "AssetStorage" becomes
    ''' "AssetStorageGrid". The edit button key below starts with this grid's upper-case value.
    ''' </summary>
    Public Const ASSETSTORAGEGRID As String = "AssetStorageGrid"
    Public Const ASSETSTORAGE_SUMMARYGRID As String = "AssetStorage_SummaryGrid"

    Public Const EXPORTASSETSTORAGEBUTTON As String = "EXPORTASSETSTORAGEBUTTON"
    Public Const EXPORTASSETSTORAGE_SUMMARYBUTTON As String = "EXPORTASSETSTORAGE_SUMMARYBUTTON"
    Public Const ASSETSTORAGEGRID_EDITASSETBUTTON As String = "ASSETSTORAGEGRID_EDITASSETBUTTON"

End Module

End Namespace
