' Holds four tab names and their button keys for the conveyor test harness details namespace. It
' has no grid names. Each tab has one action key and one CLEAR key, both prefixed with the
' upper-cased tab value.
Namespace ConveyorTestHarness.Details
    Module Constants

        Public Const TAB_LOGIN As String = "Login"
        Public Const TAB_CONVEYORMODE As String = "ConveyorMode"

        Public Const TAB_ASSETCHECKIN As String = "AssetCheckIn"
        Public Const TAB_CONVEYORLANE_BYASSETSERIALNO As String = "ConveyorLane_ByAssetSerialNo"


        ''' <summary>
        ''' These two view keys have no tab prefix, unlike the paired keys below.
        ''' </summary>
        Public Const VIEWASSETCHECKINBUTTON As String = "VIEWASSETCHECKINBUTTON"

        Public Const VIEWCONVEYORASSETBUTTON As String = "VIEWCONVEYORASSETBUTTON"

        ''' <summary>
        ''' For example, TAB_LOGIN "Login" gives LOGIN_POSTBUTTON and LOGIN_CLEARBUTTON. The
        ''' conveyor mode tab pairs GET with CLEAR instead of POST.
        ''' </summary>
        Public Const LOGIN_POSTBUTTON As String = "LOGIN_POSTBUTTON"
        Public Const LOGIN_CLEARBUTTON As String = "LOGIN_CLEARBUTTON"

        Public Const CONVEYORMODE_GETBUTTON As String = "CONVEYORMODE_GETBUTTON"
        Public Const CONVEYORMODE_CLEARBUTTON As String = "CONVEYORMODE_CLEARBUTTON"

        Public Const ASSETCHECKIN_POSTBUTTON As String = "ASSETCHECKIN_POSTBUTTON"
        Public Const ASSETCHECKIN_CLEARBUTTON As String = "ASSETCHECKIN_CLEARBUTTON"

        Public Const CONVEYORLANE_BYASSETSERIALNO_POSTBUTTON As String = "CONVEYORLANE_BYASSETSERIALNO_POSTBUTTON"
        Public Const CONVEYORLANE_BYASSETSERIALNO_CLEARBUTTON As String = "CONVEYORLANE_BYASSETSERIALNO_CLEARBUTTON"

    End Module
End Namespace
