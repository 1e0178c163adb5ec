' Keys a pick list detail screen with three tabs, two grids and many commands. Each grid key is a
' tab key with "Grid" appended, and the Main tab has none. Command names show where each command
' belongs: a PICKLIST_ prefix, a PICKLISTITEM_ tab prefix, a PICKLISTITEMGRID_ grid prefix, or no
' prefix for PRINTLABELBUTTON.
Namespace PickList.Details
Module Constants

#Region "Tabs"

    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_PICKLISTITEM As String = "PickListItem"
    Public Const TAB_STOCKLOCATIONMOVEMENT As String = "StockLocationMovement"

#End Region

#Region "Grids"

    Public Const PICKLISTITEMGRID As String = "PickListItemGrid"
    ''' <summary>
    ''' No command key here starts with this grid's name, unlike PICKLISTITEMGRID.
    ''' </summary>
    Public Const STOCKLOCATIONMOVEMENTGRID As String = "StockLocationMovementGrid"

#End Region

#Region "Commands"

    ''' <summary>
    ''' Four commands start with PICKLIST_: cancel, abort, confirm and complete.
    ''' </summary>
    Public Const PICKLIST_CANCELBUTTON As String = "PICKLIST_CANCELBUTTON"
    Public Const PICKLIST_ABORTBUTTON As String = "PICKLIST_ABORTBUTTON"
    Public Const PICKLIST_CONFIRMBUTTON As String = "PICKLIST_CONFIRMBUTTON"
    Public Const PICKLIST_COMPLETEBUTTON As String = "PICKLIST_COMPLETEBUTTON"
    Public Const PRINTLABELBUTTON As String = "PRINTLABELBUTTON"
    ''' <summary>
    ''' These four keys start with the tab name PICKLISTITEM_, not the grid name.
    ''' </summary>
    Public Const PICKLISTITEM_ADDPICKLISTITEMBUTTON As String = "PICKLISTITEM_ADDPICKLISTITEMBUTTON"
    Public Const PICKLISTITEM_ADDPICKLISTITEM_RECEIVEDBUTTON As String = "PICKLISTITEM_ADDPICKLISTITEM_RECEIVEDBUTTON"
    Public Const PICKLISTITEM_ADDPICKLISTITEM_UNEXPECTEDBUTTON As String = "PICKLISTITEM_ADDPICKLISTITEM_UNEXPECTEDBUTTON"
    Public Const PICKLISTITEM_EXPORTPICKLISTITEMLISTBUTTON As String = "PICKLISTITEM_EXPORTPICKLISTITEMLISTBUTTON"
    ''' <summary>
    ''' The eight keys from here down start with the grid name PICKLISTITEMGRID_.
    ''' </summary>
    Public Const PICKLISTITEMGRID_PICKLISTITEM_ABORTBUTTON As String = "PICKLISTITEMGRID_PICKLISTITEM_ABORTBUTTON"
    ''' <summary>
    ''' Abort and Missing each have a matching _UNDO key, so these keys come in pairs.
    ''' </summary>
    Public Const PICKLISTITEMGRID_PICKLISTITEM_ABORT_UNDOBUTTON As String = "PICKLISTITEMGRID_PICKLISTITEM_ABORT_UNDOBUTTON"
    Public Const PICKLISTITEMGRID_PICKLISTITEM_MISSINGBUTTON As String = "PICKLISTITEMGRID_PICKLISTITEM_MISSINGBUTTON"
    Public Const PICKLISTITEMGRID_PICKLISTITEM_MISSING_UNDOBUTTON As String = "PICKLISTITEMGRID_PICKLISTITEM_MISSING_UNDOBUTTON"
    Public Const PICKLISTITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON As String = "PICKLISTITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON"
    Public Const PICKLISTITEMGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON As String = "PICKLISTITEMGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
    Public Const PICKLISTITEMGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON As String = "PICKLISTITEMGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON"
    Public Const PICKLISTITEMGRID_EDITSALESORDERBUTTON As String = "PICKLISTITEMGRID_EDITSALESORDERBUTTON"

#End Region

End Module
End Namespace
