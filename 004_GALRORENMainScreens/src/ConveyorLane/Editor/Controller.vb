' Connects the editor's controls to BusinessLogic: the save and cancel clicks and the
' ToggleStateChanged event of each of the nine check boxes are each attached to a matching
' handler.
Namespace ConveyorLane.Editor
Public Class Controller
    ''' <summary>
    ''' Handlers are attached every time a Controller is built. Configuration builds one only while
    ''' its field is Nothing, so respawning does not attach them twice, and config.Fields and
    ''' config.BusinessLogic must already exist.
    ''' </summary>
    Public Sub New(config As Screens.ConveyorLane.Editor.Configuration)

        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.IsDisposalCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsDisposalCheckBox_ToggleStateChanged
            AddHandler .Fields.IsErrorCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsErrorCheckBox_ToggleStateChanged
            AddHandler .Fields.IsForeignAssetOrUnknownCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsForeignAssetOrUnknownCheckBox_ToggleStateChanged
            AddHandler .Fields.IsOtherOutputCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOtherOutputCheckBox_ToggleStateChanged
            AddHandler .Fields.IsOtherOwnerCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOtherOwnerCheckBox_ToggleStateChanged
            AddHandler .Fields.IsQuarantineOrStorageCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsQuarantineOrStorageCheckBox_ToggleStateChanged
            AddHandler .Fields.IsTriageRefubishmentCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsTriageRefubishmentCheckBox_ToggleStateChanged
            AddHandler .Fields.IsUnknownOwnerCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUnknownOwnerCheckBox_ToggleStateChanged
            AddHandler .Fields.IsWorkReqAtCheckInCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWorkReqAtCheckInCheckBox_ToggleStateChanged
        End With

    End Sub

End Class
End Namespace
