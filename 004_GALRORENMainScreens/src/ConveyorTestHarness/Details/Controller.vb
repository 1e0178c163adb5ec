' Connects the screen's tab-change event and each button's Click event to a matching handler on
' the configuration's BusinessLogic object, so that this is the only place where the screen's
' controls and the logic they trigger meet.
Namespace ConveyorTestHarness.Details


  Public Class Controller


#Region "Constructor...."

    ''' <summary>
    ''' The config must already hold both Fields and BusinessLogic. Each new Controller adds
    ''' handlers without removing any, so building two on one config makes every click run twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

      With config
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
        AddHandler .Fields.ViewAssetCheckInButton.Click, AddressOf .BusinessLogic.VIEWASSETCHECKINBUTTON_Click
        AddHandler .Fields.ViewConveyorAssetButton.Click, AddressOf .BusinessLogic.VIEWCONVEYORASSETBUTTON_Click
        AddHandler .Fields.Login_PostButton.Click, AddressOf .BusinessLogic.Login_PostButton_Click
        AddHandler .Fields.Login_ClearButton.Click, AddressOf .BusinessLogic.Login_ClearButton_Click
        AddHandler .Fields.ConveyorMode_GetButton.Click, AddressOf .BusinessLogic.ConveyorMode_GetButton_Click
        AddHandler .Fields.ConveyorMode_ClearButton.Click, AddressOf .BusinessLogic.ConveyorMode_ClearButton_Click
        AddHandler .Fields.AssetCheckIn_PostButton.Click, AddressOf .BusinessLogic.AssetCheckIn_PostButton_Click
        AddHandler .Fields.AssetCheckIn_ClearButton.Click, AddressOf .BusinessLogic.AssetCheckIn_ClearButton_Click
        AddHandler .Fields.ConveyorLane_ByAssetSerialNo_PostButton.Click, AddressOf .BusinessLogic.ConveyorLane_ByAssetSerialNo_PostButton_Click
        AddHandler .Fields.ConveyorLane_ByAssetSerialNo_ClearButton.Click, AddressOf .BusinessLogic.ConveyorLane_ByAssetSerialNo_ClearButton_Click
      End With

    End Sub

#End Region

  End Class


End Namespace
