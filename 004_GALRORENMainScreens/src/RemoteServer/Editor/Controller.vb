Namespace RemoteServer.Editor
  ''' <summary>
  ''' Wires the editor's buttons and every field's change to BusinessLogic. Written after
  ''' TemplateFile.Editor's controller.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Each AddressOf binds to the BusinessLogic object that exists when this constructor runs.
    ''' Replacing Configuration's BusinessLogic afterwards would leave these controls calling the
    ''' old one. No RemoveHandler appears in these files, so the handlers stay attached for as long
    ''' as the controls live.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config.Fields
        AddHandler .MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click
        AddHandler .MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
        AddHandler .AdminNameTextBox.TextChanged, AddressOf config.BusinessLogic.AdminNameTextBox_TextChanged
        AddHandler .DisplayNameTextBox.TextChanged, AddressOf config.BusinessLogic.DisplayNameTextBox_TextChanged
        AddHandler .EmailSignatureTextBox.TextChanged, AddressOf config.BusinessLogic.EmailSignatureTextBox_TextChanged
        ' The check box reports changes through ToggleStateChanged and the combo box through
        ' SelectedValueChanged, while every text box uses TextChanged. RemoteServerID and ClientID
        ' are plain properties, not controls, so they get no handler.
        AddHandler .IsSecureCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsSecureCheckBox_ToggleStateChanged
        AddHandler .LoginPasswordTextBox.TextChanged, AddressOf config.BusinessLogic.LoginPasswordTextBox_TextChanged
        AddHandler .PortTextBox.TextChanged, AddressOf config.BusinessLogic.PortTextBox_TextChanged
        AddHandler .RootFolderTextBox.TextChanged, AddressOf config.BusinessLogic.RootFolderTextBox_TextChanged
        AddHandler .ServerNameTextBox.TextChanged, AddressOf config.BusinessLogic.ServerNameTextBox_TextChanged
        AddHandler .ServerTypeIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ServerTypeIDComboBox_SelectedValueChanged
        AddHandler .UNCFolderTextBox.TextChanged, AddressOf config.BusinessLogic.UNCFolderTextBox_TextChanged
        AddHandler .UserNameTextBox.TextChanged, AddressOf config.BusinessLogic.UserNameTextBox_TextChanged
      End With
    End Sub
  End Class
End Namespace
