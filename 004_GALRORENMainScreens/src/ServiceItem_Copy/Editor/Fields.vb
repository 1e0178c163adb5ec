' Holds the editor's controls and the contract values the binder fills in. The constructor builds
' the header labels, the Save and Close buttons, and the required source-contract combo with its
' label. The four nullable values start as Nothing and are set by DataBinder.RefreshControls.
Option Explicit On
Option Strict On
Option Infer Off

Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports System.Drawing

Namespace ServiceItem_Copy.Editor

    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property AppScreenID As Integer? = 4071

        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' AssetTypeID and ServiceTypeID together decide whether the combo is enabled and what it
        ''' lists; ServiceContractID is the copy target, and ServiceContractFullName the subtitle.
        ''' </summary>
        Public Property AssetTypeID As Integer? = Nothing
        Public Property ServiceContractFullName As String = Nothing
        Public Property ServiceContractID As Integer? = Nothing
        Public Property ServiceTypeID As Integer? = Nothing
        Public Property FromServiceContractIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FromServiceContractIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            'INSTANTIATE FIELDs

            With Me

                .HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Copy Service Steps"}
                .HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

                .MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
                .MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
                ' Save and the combo pair get the Service Contracts security group; Close gets
                ' none.
                .MainSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

                ' Marked required, matching the asterisk in its label caption.
                .FromServiceContractIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "FromServiceContractIDComboBox", .IsRequired = True, .Height = 23}
                .FromServiceContractIDComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
                ' This design-time permission is Enabled; at run time DataBinder sets the
                ' dependency permission to Enabled or Hidden from the loaded type IDs.
                .FromServiceContractIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                .FromServiceContractIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "From Service Contract: *"}
                .FromServiceContractIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            End With

        End Sub

    End Class

End Namespace
