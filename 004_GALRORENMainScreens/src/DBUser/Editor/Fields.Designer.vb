Namespace DBUser.Editor
Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Configuration and Contructor(s)"

  Public Sub New(configuration As Configuration)
    _cfg = configuration

    Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "User"}
    Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
    Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
    Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
    Me.MainSaveButton.ControlPermissions.SecurityGroup = "Users"
    Me.MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
    Me.MainDeleteButton.ControlPermissions.SecurityGroup = "Users"
    Me.Main_SelectSignatureImageButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Browse ...", .Name = "SelectSignatureImage", .Height = 23, .IsDataAction = False}
    Me.Main_SelectSignatureImageButton.ControlPermissions.SecurityGroup = "User Edit"
    Me.Main_ClearSignatureImageButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "Cle&ar", .Name = "ClearSignatureImage", .Height = 23, .IsDataAction = False}
    Me.Main_ClearSignatureImageButton.ControlPermissions.SecurityGroup = "User Edit"
    Me.ClientIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ClientIDComboBox", .Height = 23}
    Me.ClientIDComboBox.ControlPermissions.SecurityGroup = "User Edit"
    Me.ClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.ClientIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Client:"}
    Me.ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "User Edit"
    Me.DefaultLocationIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "DefaultLocationIDComboBox", .Height = 23}
    Me.DefaultLocationIDComboBox.ControlPermissions.SecurityGroup = "User Edit"
    Me.DefaultLocationIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.DefaultLocationIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Default Location:"}
    Me.DefaultLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "User Edit"
    Me.DisplayNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DisplayNameTextBox", .IsRequired = True, .MaxLength = 30, .Height = 23}
    Me.DisplayNameTextBox.ControlPermissions.SecurityGroup = "User Edit"
    Me.DisplayNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.DisplayNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Display Name: *"}
    Me.DisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "User Edit"
    Me.EmailAddressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "EmailAddressTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
    Me.EmailAddressTextBox.ControlPermissions.SecurityGroup = "User Edit"
    Me.EmailAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.EmailAddressTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Email Address: *"}
    Me.EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "User Edit"
    Me.IsActiveCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsActiveCheckBox", .Height = 23}
    Me.IsActiveCheckBox.ControlPermissions.SecurityGroup = "User Edit"
    Me.IsActiveCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.IsActiveCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Active?:"}
    Me.IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "User Edit"
    Me.IsStatementLimitExceededRecipientCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsStatementLimitExceededRecipientCheckBox", .Height = 23}
    Me.IsStatementLimitExceededRecipientCheckBox.ControlPermissions.SecurityGroup = "User Edit"
    Me.IsStatementLimitExceededRecipientCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.IsStatementLimitExceededRecipientCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Statement Approval Limit Exceeded Notification?:"}
    Me.IsStatementLimitExceededRecipientCheckBox_Label.ControlPermissions.SecurityGroup = "User Edit"
    Me.IsUseCase4AuthorisedCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsUseCase4AuthorisedCheckBox", .Height = 23}
    Me.IsUseCase4AuthorisedCheckBox.ControlPermissions.SecurityGroup = "User Set Use Case 4"
    Me.IsUseCase4AuthorisedCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.IsUseCase4AuthorisedCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Use Case 4 Authorised?:"}
    Me.IsUseCase4AuthorisedCheckBox_Label.ControlPermissions.SecurityGroup = "User Set Use Case 4"
    Me.OfficePhoneTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "OfficePhoneTextBox", .MaxLength = 50, .Height = 23}
    Me.OfficePhoneTextBox.ControlPermissions.SecurityGroup = "User Edit"
    Me.OfficePhoneTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.OfficePhoneTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Office Phone:"}
    Me.OfficePhoneTextBox_Label.ControlPermissions.SecurityGroup = "User Edit"
    Me.SignatureImagePictureBox = New RalnoRo.WinForms.Controls.PictureBoxes.PictureBox() With {.Name = "SignatureImagePictureBox", .Height = 23}
    Me.SignatureImagePictureBox.ControlPermissions.SecurityGroup = "Users"
    Me.SignatureImagePictureBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadNotWrite
    Me.SignatureImagePictureBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Signature Image:"}
    Me.SignatureImagePictureBox_Label.ControlPermissions.SecurityGroup = "Users"
    Me.UserInitialsTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "UserInitialsTextBox", .IsRequired = True, .MaxLength = 4, .Height = 23}
    Me.UserInitialsTextBox.ControlPermissions.SecurityGroup = "User Edit"
    Me.UserInitialsTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.UserInitialsTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Initials: *"}
    Me.UserInitialsTextBox_Label.ControlPermissions.SecurityGroup = "User Edit"
    Me.UserNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "UserNameTextBox", .IsRequired = True, .MaxLength = 25, .Height = 23}
    Me.UserNameTextBox.ControlPermissions.SecurityGroup = "User Edit"
    Me.UserNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.UserNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Username: *"}
    Me.UserNameTextBox_Label.ControlPermissions.SecurityGroup = "User Edit"
    Me.UserRoleIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "UserRoleIDComboBox", .IsRequired = True, .Height = 23}
    Me.UserRoleIDComboBox.ControlPermissions.SecurityGroup = "User Set User Role"
    Me.UserRoleIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.UserRoleIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "User Role: *"}
    Me.UserRoleIDComboBox_Label.ControlPermissions.SecurityGroup = "User Set User Role"
    Me.IsAutoCollapseFilterPanelCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsAutoCollapseFilterPanelCheckBox", .Height = 23}
    Me.IsAutoCollapseFilterPanelCheckBox.ControlPermissions.SecurityGroup = "User Edit"
    Me.IsAutoCollapseFilterPanelCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.IsAutoCollapseFilterPanelCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Auto-Collapse Filter Panel?:"}
    Me.IsAutoCollapseFilterPanelCheckBox_Label.ControlPermissions.SecurityGroup = "User Edit"
    Me.IsAutoCollapseLeftMenuCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsAutoCollapseLeftMenuCheckBox", .Height = 23}
    Me.IsAutoCollapseLeftMenuCheckBox.ControlPermissions.SecurityGroup = "User Edit"
    Me.IsAutoCollapseLeftMenuCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.IsAutoCollapseLeftMenuCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Auto-Collapse Menu?:"}
    Me.IsAutoCollapseLeftMenuCheckBox_Label.ControlPermissions.SecurityGroup = "User Edit"
  End Sub

  Private ReadOnly _cfg As Configuration

#End Region

#Region "Header Fields"

#Region "#AppScreenID - Traits"

  Public Property AppScreenID As Integer? = 4020

#End Region

#Region "#HeaderPanel- Title and Subtitle Fields"

  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

#End Region

#Region "#MainSave- MainDelete- and MainCancel Fields"

  Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

#End Region

#Region "#Main_SelectSignatureImageButton- Main_ClearSignatureImageButton Fields"

  Public Property Main_SelectSignatureImageButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property Main_ClearSignatureImageButton As RalnoRo.WinForms.Controls.Buttons.Button

#End Region

#End Region

#Region "Main Form Fields"

#Region "#DBUserID Field - Primary key of the user"

  Public Property DBUserID As Integer? = Nothing

#End Region

#Region "#HasTwoFactor- IsSingleSignOn Fields"

  Public Property HasTwoFactor As Boolean? = Nothing
  Public Property IsSingleSignOn As Boolean? = Nothing

#End Region

#Region "#PrevDBUserID Editor Controls"

  Public Property PrevDBUserID As Integer? = Nothing

  Public Property PrevEmailAddress As String = Nothing

#End Region

#Region "#IsWebUser Editor Controls"

  Public Property IsWebUser As Boolean? = Nothing

#End Region

#Region "#IsWindowsUser Editor Controls"

  Public Property IsWindowsUser As Boolean? = Nothing

#End Region

#Region "#Input/Editor Controls"

  Public Property ClientIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property ClientIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
  Public Property DefaultLocationIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property DefaultLocationIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
  Public Property DisplayNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property DisplayNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property EmailAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property EmailAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property IsActiveCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property IsActiveCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
  Public Property IsStatementLimitExceededRecipientCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property IsStatementLimitExceededRecipientCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
  Public Property IsUseCase4AuthorisedCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property IsUseCase4AuthorisedCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
  Public Property OfficePhoneTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property OfficePhoneTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property SignatureImagePictureBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property SignatureImagePictureBox As RalnoRo.WinForms.Controls.PictureBoxes.PictureBox
  Public Property UserInitialsTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property UserInitialsTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property UserNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property UserNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property UserRoleIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property UserRoleIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
  Public Property IsAutoCollapseFilterPanelCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property IsAutoCollapseFilterPanelCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
  Public Property IsAutoCollapseLeftMenuCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property IsAutoCollapseLeftMenuCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

#End Region

#End Region

End Class
End Namespace
