Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons

Namespace RepatAssetAction.Editor

    Public Class Fields : Implements IFields

        Private ReadOnly _cfg As Configuration

#Region " *** Interface Fields *** "

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property AppScreenID As Integer? = 5589
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

#End Region

#Region " *** Screen Fields *** "

        Public Property ClientID As Integer? = Nothing
        Public Property RepatAssetActionID As Integer? = Nothing
        Public Property ClaimOwnershipYNAnswer_IsYes As Boolean? = Nothing
        Public Property OwnerClientName As String = Nothing

        Public Property ActionTextTextBox_Label As Label
        Public Property ActionTextTextBox As NonMaskedTextBox
        Public Property ClaimOwnershipYNAnswerIDComboBox_Label As Label
        Public Property ClaimOwnershipYNAnswerIDComboBox As ComboBox
        Public Property OwnerClientIDComboBox_Label As Label
        Public Property OwnerClientIDComboBox As ComboBox
        Public Property ImportProgressTextBox_Label As Label
        Public Property ImportProgressTextBox As NonMaskedTextBox

#End Region

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            '***********************************************************
            ' *** Init HEADER Labels
            '***********************************************************

            HeaderPanelTitleLabel = New Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Import Repat Assets Action File"
            }

            HeaderPanelSubTitleLabel = New Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            Dim cancelbutton1 As New Button With {
                .Name = "CancelButton",
                .Caption = "&Close"
            }
            cancelbutton1.Height = 29
            cancelbutton1.DefaultTabStop = False
            MainCancelButton = cancelbutton1


            Dim savebutton1 As New Button With {
                .IsDataAction = True,
                .Caption = "&Save"
            }
            savebutton1.Height = 29
            savebutton1.DefaultTabStop = False
            MainSaveButton = savebutton1
            MainSaveButton.ControlPermissions.SecurityGroup = "Asset Repatriation"


            Dim actiontexttextbox1 As New NonMaskedTextBox With {
                .Name = "ActionTextTextBox",
                .MaxLength = 250000,
                .IsMultiLine = True
            }
            actiontexttextbox1.Height = 23
            ActionTextTextBox = actiontexttextbox1
            ActionTextTextBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
            ActionTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required

            ActionTextTextBox_Label = New Label With {.Caption = "Action Text:"}
            ActionTextTextBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"

            Dim claimownershipyesnoanswerid1 As New ComboBox With {
                .Name = "ClaimOwnershipYNAnswerIDComboBox",
                .IsRequired = True
            }
            claimownershipyesnoanswerid1.Height = 23
            ClaimOwnershipYNAnswerIDComboBox = claimownershipyesnoanswerid1
            ClaimOwnershipYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
            ClaimOwnershipYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required

            ClaimOwnershipYNAnswerIDComboBox_Label = New Label With {.Caption = "Asset(s) belong to Owner?: *"}
            ClaimOwnershipYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"

            Dim ownerclientid1 As New ComboBox With {
                .Name = "OwnerClientIDComboBox",
                .IsRequired = True
            }
            ownerclientid1.Height = 23
            OwnerClientIDComboBox = ownerclientid1
            OwnerClientIDComboBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
            OwnerClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required

            OwnerClientIDComboBox_Label = New Label With {.Caption = "Owner: *"}
            OwnerClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"

            Dim progresstextbox1 As New NonMaskedTextBox With {.Name = "ImportProgressTextBox"}
            progresstextbox1.Height = 23
            ImportProgressTextBox = progresstextbox1
            ImportProgressTextBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
            ImportProgressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

            ImportProgressTextBox_Label = New Label With {.Caption = "Status:"}
            ImportProgressTextBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"

        End Sub

    End Class

End Namespace
