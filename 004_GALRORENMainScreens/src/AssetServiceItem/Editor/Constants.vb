' Declares the "Main" tab key and four button keys for an editor screen.
Namespace AssetServiceItem.Editor

Module Constants

    Public Const TAB_MAIN As String = "Main"

    ''' <summary>
    ''' Each button key here starts with MAIN_, the upper-case form of the TAB_MAIN value.
    ''' </summary>
    Public Const MAIN_EDITASSETSERVICEITEM_PREVBUTTON As String = "MAIN_EDITASSETSERVICEITEM_PREVBUTTON"
    Public Const MAIN_EDITASSETSERVICEITEM_NEXTBUTTON As String = "MAIN_EDITASSETSERVICEITEM_NEXTBUTTON"
    Public Const MAIN_SHOWFAILURECATEGORYBUTTON As String = "MAIN_SHOWFAILURECATEGORYBUTTON"
    Public Const MAIN_EDITASSETSERVICEITEM_FILEBUTTON As String = "MAIN_EDITASSETSERVICEITEM_FILEBUTTON"

End Module

End Namespace
