' Holds the string keys for the tabs, grids and command buttons of a dispatch load detail screen,
' plus the interaction type used on refresh. Each grid key is a tab key with "Grid" appended; for
' example StockLocation_DispatchPallet becomes StockLocation_DispatchPalletGrid. The Main tab has
' no grid key. The module has no access modifier, so as a VB Module it is Friend, and these values
' are visible only inside this assembly.
Namespace DispatchLoad.Details
Module Constants

#Region "Tabs"

    ''' <summary>
    ''' The interaction Configuration passes when a tab's content is refreshed on showing the screen.
    ''' </summary>
    Public Const USER_INTERACTION As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Refresh

    ''' <summary>
    ''' Main is the one tab here with no matching grid key.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_STOCKLOCATION_DISPATCHPALLET As String = "StockLocation_DispatchPallet"
    Public Const TAB_SALESORDERLINE As String = "SalesOrderLine"
    Public Const TAB_DISPATCHLOADORDER As String = "DispatchLoadOrder"

#End Region

#Region "Grids"

    ''' <summary>
    ''' Renaming a tab key without renaming its grid key would break the rule that each grid key is
    ''' a tab key plus "Grid".
    ''' </summary>
    Public Const STOCKLOCATION_DISPATCHPALLETGRID As String = "StockLocation_DispatchPalletGrid"
    Public Const SALESORDERLINEGRID As String = "SalesOrderLineGrid"
    Public Const DISPATCHLOADORDERGRID As String = "DispatchLoadOrderGrid"

#End Region

#Region "Commands"

    ''' <summary>
    ''' Every command key's value repeats its constant name exactly, so a key seen at run time can
    ''' be found in the source by plain text search.
    ''' </summary>
    Public Const EDITSTOCKLOCATION_ASSIGNDISPATCHLOADBUTTON As String = "EDITSTOCKLOCATION_ASSIGNDISPATCHLOADBUTTON"

    Public Const DISPATCHBUTTON As String = "DISPATCHBUTTON"
    Public Const CANCELLOADBUTTON As String = "CANCELLOADBUTTON"
    ''' <summary>
    ''' This key starts with the tab name STOCKLOCATION_DISPATCHPALLET_, not the grid name that the
    ''' next three keys use as their prefix.
    ''' </summary>
    Public Const STOCKLOCATION_DISPATCHPALLET_EXPORTDISPATCHLOAD_STOCKLOCATIONDISPATCHPALLETBUTTON As String = "STOCKLOCATION_DISPATCHPALLET_EXPORTDISPATCHLOAD_STOCKLOCATIONDISPATCHPALLETBUTTON"
    ''' <summary>
    ''' Keys that begin with a grid name in upper case, such as STOCKLOCATION_DISPATCHPALLETGRID_,
    ''' name that grid; DISPATCHBUTTON and CANCELLOADBUTTON carry no tab or grid prefix.
    ''' </summary>
    Public Const STOCKLOCATION_DISPATCHPALLETGRID_CLEARBUTTON As String = "STOCKLOCATION_DISPATCHPALLETGRID_CLEARBUTTON"
    Public Const STOCKLOCATION_DISPATCHPALLETGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON As String = "STOCKLOCATION_DISPATCHPALLETGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON"
    Public Const STOCKLOCATION_DISPATCHPALLETGRID_EDITDISPATCHORDERBUTTON As String = "STOCKLOCATION_DISPATCHPALLETGRID_EDITDISPATCHORDERBUTTON"
    Public Const SALESORDERLINE_EXPORTDISPATCHLOAD_ASSETBUTTON As String = "SALESORDERLINE_EXPORTDISPATCHLOAD_ASSETBUTTON"
    Public Const SALESORDERLINEGRID_EDITASSETBUTTON As String = "SALESORDERLINEGRID_EDITASSETBUTTON"
    Public Const SALESORDERLINEGRID_EDITDISPATCHORDERBUTTON As String = "SALESORDERLINEGRID_EDITDISPATCHORDERBUTTON"
    Public Const DISPATCHLOADORDERGRID_EDITDISPATCHORDERBUTTON As String = "DISPATCHLOADORDERGRID_EDITDISPATCHORDERBUTTON"
    Public Const DISPATCHLOADORDERGRID_DELETEBUTTON As String = "DISPATCHLOADORDERGRID_DELETEBUTTON"

#End Region

End Module
End Namespace
