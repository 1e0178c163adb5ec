' Builds the controls for an editor screen titled "Role Permission": header labels, Save and Close
' buttons, a required permission-type combo box and two free-text boxes, each with a caption
' label. Everything is created in the constructor, so the properties hold ready-made controls once
' an instance exists. The Save button, combo box, text boxes and field labels all carry the "User
' Roles" security group, while Close and the header labels carry none.
Imports System.Drawing
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports GALROREN.Common

Namespace DBUserRoleSecurity.Editor

    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        ''' <summary>
        ''' The constructor does not create this label, so it is Nothing after construction, unlike
        ''' the other header labels.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Nullable with a fixed default, so callers may override or clear the screen identifier.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4564
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' Nullable and Nothing by default, so an absent record ID stays distinct from zero.
        ''' </summary>
        Public Property UserRoleSecurityID As Integer? = Nothing

        Public Property PermissionTypeIDComboBox_Label As Label
        Public Property PermissionTypeIDComboBox As ComboBox

        Public Property SecurityGroupNameTextBox_Label As Label
        Public Property SecurityGroupNameTextBox As NonMaskedTextBox

        Public Property UserRoleNameTextBox_Label As Label
        Public Property UserRoleNameTextBox As NonMaskedTextBox

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            HeaderPanelTitleLabel = New Label() With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Role Permission"
            }

            ' No caption is set, so the subtitle starts empty; its 12-point font is smaller than
            ' the 14-point title.
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            MainCancelButton = New Button() With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Marked as a data action and, unlike Close, placed in the security group below.
            MainSaveButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            MainSaveButton.ControlPermissions.SecurityGroup = "User Roles"

            ' This is the only required field, and its label caption ends in an asterisk to match;
            ' its design permission type differs from the text boxes' Optional.
            PermissionTypeIDComboBox = New ComboBox() With {
                .Name = "PermissionTypeIDComboBox",
                .IsRequired = True,
                .Height = 23
            }

            PermissionTypeIDComboBox.ControlPermissions.SecurityGroup = "User Roles"
            PermissionTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ComboListManager

            PermissionTypeIDComboBox_Label = New Label() With {.Caption = "Permission Type: *"}
            PermissionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "User Roles"

            ' The group string is repeated as a literal on every control, so renaming it means
            ' editing each occurrence.
            SecurityGroupNameTextBox = New NonMaskedTextBox() With {.Name = "SecurityGroupNameTextBox", .Height = 23}
            SecurityGroupNameTextBox.ControlPermissions.SecurityGroup = "User Roles"
            SecurityGroupNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            SecurityGroupNameTextBox_Label = New Label() With {.Caption = "Security Group:"}
            SecurityGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "User Roles"

            UserRoleNameTextBox = New NonMaskedTextBox() With {.Name = "UserRoleNameTextBox", .Height = 23}
            UserRoleNameTextBox.ControlPermissions.SecurityGroup = "User Roles"
            UserRoleNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            UserRoleNameTextBox_Label = New Label() With {.Caption = "User Role:"}
            UserRoleNameTextBox_Label.ControlPermissions.SecurityGroup = "User Roles"

        End Sub

    End Class

End Namespace
