Namespace DBUserRoleSecurity.Editor
  ''' <summary>
  ''' Wires the editor's buttons and the permission type's change to BusinessLogic. Written after
  ''' RemoteServer.Editor's controller.
  ''' </summary>
  Public Class Controller
    Public Sub New(config As Configuration)
      With config.Fields
        AddHandler .MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click
        AddHandler .MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
        AddHandler .PermissionTypeIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.PermissionTypeIDComboBox_SelectedValueChanged
      End With
    End Sub
  End Class
End Namespace
