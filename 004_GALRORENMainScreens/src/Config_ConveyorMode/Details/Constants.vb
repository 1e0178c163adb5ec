' Holds the tab and grid names and the button keys for the conveyor mode details namespace. Each
' grid value is its tab value with "Grid" appended. For example, "ConveyorLane" becomes
' "ConveyorLaneGrid".
Namespace Config_ConveyorMode.Details
    Module Constants
        Public Const TAB_MAIN As String = "Main"

        Public Const TAB_CONVEYORLANE As String = "ConveyorLane"
        Public Const TAB_CONVEYOROUTPUT As String = "ConveyorOutput"
        Public Const TAB_CONVEYORLANEOWNERCLIENT As String = "ConveyorLaneOwnerClient"

        Public Const CONVEYORLANEGRID As String = "ConveyorLaneGrid"
        Public Const CONVEYOROUTPUTGRID As String = "ConveyorOutputGrid"
        Public Const CONVEYORLANEOWNERCLIENTGRID As String = "ConveyorLaneOwnerClientGrid"

        ''' <summary>
        ''' VIEWSTOCKTAKEBUTTON has no prefix, while the next five keys carry the upper-cased
        ''' TAB_MAIN value and an underscore.
        ''' </summary>
        Public Const VIEWSTOCKTAKEBUTTON As String = "VIEWSTOCKTAKEBUTTON"
        Public Const MAIN_VIEWMOVEMENT_CHECKEDINBUTTON As String = "MAIN_VIEWMOVEMENT_CHECKEDINBUTTON"
        Public Const MAIN_EDITSTOCKTAKEASSETBUTTON As String = "MAIN_EDITSTOCKTAKEASSETBUTTON"
        Public Const MAIN_EDITDISPATCHORDER_PROCESSINGBUTTON As String = "MAIN_EDITDISPATCHORDER_PROCESSINGBUTTON"
        Public Const MAIN_EDITSTOCKTAKEASSET_POSTCHECKINBUTTON As String = "MAIN_EDITSTOCKTAKEASSET_POSTCHECKINBUTTON"
        Public Const MAIN_EDITSTOCKTAKEASSET_DISPATCHPALLETRESORTBUTTON As String = "MAIN_EDITSTOCKTAKEASSET_DISPATCHPALLETRESORTBUTTON"

        ''' <summary>
        ''' The grid-row keys start with the upper-cased grid value. For example, "ConveyorLaneGrid"
        ''' gives CONVEYORLANEGRID_.
        ''' </summary>
        Public Const CONVEYORLANEGRID_EDITCONVEYORLANEBUTTON As String = "CONVEYORLANEGRID_EDITCONVEYORLANEBUTTON"

        ''' <summary>
        ''' The prefix is the upper-cased TAB_CONVEYOROUTPUT value, so this key belongs to the
        ''' output tab rather than its grid.
        ''' </summary>
        Public Const CONVEYOROUTPUT_CONVEYOROUTPUT_REFRESHBUTTON As String = "CONVEYOROUTPUT_CONVEYOROUTPUT_REFRESHBUTTON"

        Public Const CONVEYORLANEOWNERCLIENTGRID_DELETEBUTTON As String = "CONVEYORLANEOWNERCLIENTGRID_DELETEBUTTON"
    End Module
End Namespace
