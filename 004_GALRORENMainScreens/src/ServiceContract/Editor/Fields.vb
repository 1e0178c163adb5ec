' Builds and styles, in one constructor, the full set of controls for a service contract editor
' screen: a header title and subtitle, a close and a save button, and four required inputs, each
' paired with a caption label. The properties expose these controls for other code to lay out and
' bind. The save button, every input and every input label share the "Service Contracts" security
' group. The inputs also get the OffDesignEnable permission type. Further nullable properties hold
' contract values that have no control here and start as Nothing.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces


Namespace ServiceContract.Editor

    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title gets a fixed caption in white at size 14. The yellow subtitle at size 12
            ' gets no caption here, so it shows nothing until other code sets one.
            Me.HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Add Service Contract"
            }
            Me.HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = System.Drawing.Color.Yellow
                }

            ' Neither header button is a default tab stop. Only the close button is given a Name.
            Me.MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
               .DefaultTabStop = False
               }

            ' The save button is the only button marked as a data action. It is also the only
            ' button placed in the security group; the close button gets no permission settings.
            Me.MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
               .DefaultTabStop = False
               }

            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

            ' Each input follows one pattern: a Name, IsRequired True, height 23, the security
            ' group and OffDesignEnable. Its label caption ends in " *" to match the required
            ' flag, and the label gets the group but no DesignPermissionType.
            Me.AssetTypeIDComboBox = New ComboBox() With {
            .Name = "AssetTypeIDComboBox",
            .IsRequired = True,
            .Height = 23
            }
            Me.AssetTypeIDComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
            Me.AssetTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OffDesignEnable

            Me.AssetTypeIDComboBox_Label = New Label() With {
            .Caption = "Asset Type: *"
            }
            Me.AssetTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            Me.ClientIDComboBox = New ComboBox() With {
            .Name = "ClientIDComboBox",
            .IsRequired = True,
            .Height = 23
            }
            Me.ClientIDComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
            Me.ClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OffDesignEnable

            Me.ClientIDComboBox_Label = New Label() With {
            .Caption = "Client: *"
            }
            Me.ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            ' MaxLength caps the contract account name at 50 characters. It is the only input that
            ' is a text box rather than a combo box.
            Me.ServiceContractNameTextBox = New NonMaskedTextBox() With {
            .Name = "ServiceContractNameTextBox",
            .IsRequired = True,
            .MaxLength = 50,
            .Height = 23
            }
            Me.ServiceContractNameTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
            Me.ServiceContractNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OffDesignEnable

            Me.ServiceContractNameTextBox_Label = New Label() With {
            .Caption = "Service Contract Account: *"
            }
            Me.ServiceContractNameTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            Me.ServiceTypeIDComboBox = New ComboBox() With {
            .Name = "ServiceTypeIDComboBox",
            .IsRequired = True,
            .Height = 23
            }
            Me.ServiceTypeIDComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
            Me.ServiceTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OffDesignEnable

            Me.ServiceTypeIDComboBox_Label = New Label() With {
            .Caption = "Service Type: *"
            }
            Me.ServiceTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        End Sub

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        ''' <summary>
        ''' The constructor never creates this label, so it stays Nothing until something assigns
        ''' it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' This is the only property in the class that starts with a value rather than Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4068

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' Because these are nullable and start as Nothing, "not yet set" can be told apart from
        ''' False or 0.
        ''' </summary>
        Public Property IsActive As Boolean? = Nothing
        Public Property IsAllAssetModel As Boolean? = Nothing
        Public Property IsDefault As Boolean? = Nothing
        Public Property Notes As String = Nothing
        Public Property ServiceContractID As Integer? = Nothing
        Public Property StoreAfterDays As Integer? = Nothing

        Public Property AssetTypeIDComboBox_Label As Label
        Public Property AssetTypeIDComboBox As ComboBox
        Public Property ClientIDComboBox_Label As Label
        Public Property ClientIDComboBox As ComboBox
        Public Property ServiceContractNameTextBox_Label As Label
        Public Property ServiceContractNameTextBox As NonMaskedTextBox
        Public Property ServiceTypeIDComboBox_Label As Label
        Public Property ServiceTypeIDComboBox As ComboBox

    End Class

End Namespace
