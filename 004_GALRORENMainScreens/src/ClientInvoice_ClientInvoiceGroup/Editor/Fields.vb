' Builds the editor's controls: header labels, Save and Close buttons, and the required client and
' invoice-group combo boxes with their captions. All of them except Close and the two header
' labels join the "Client Invoices" security group. Only construction happens here. DataBinder
' later fills the combos and sets the group combo's dependency permission at run time. The design
' permission set here stays Editable for both combos.
Imports RalnoRo.WinForms.Interfaces
Imports CSWF = RalnoRo.WinForms.Controls
Imports SSH = RalnoRo.WinForms.Helpers.StyleHelper

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Imports APSV = GALROREN.Common.Helpers.APSV

Namespace ClientInvoice_ClientInvoiceGroup.Editor
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Configuration passed to the constructor, set once and never reassigned.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property AppScreenID As Integer? = 5981


        Public Property MainSaveButton As CSWF.Buttons.Button
        Public Property MainCancelButton As CSWF.Buttons.Button


        Public Property ClientIDComboBox_Label As CSWF.Labels.Label
        Public Property ClientIDComboBox As CSWF.ComboBoxes.ComboBox
        Public Property ClientInvoiceGroupIDComboBox_Label As CSWF.Labels.Label
        Public Property ClientInvoiceGroupIDComboBox As CSWF.ComboBoxes.ComboBox


        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title uses a 14 pt font (12 + 2) in white. The subtitle uses 12 pt (10 + 2) in
            ' yellow and has no caption set here.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Font = SSH.GetFont(12.0F + 2, False, False),
                .ForeColor = Color.White,
                .Caption = "Add Invoice Group Invoice(s)"
            }

            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Font = SSH.GetFont(10.0F + 2, False, False),
                .ForeColor = Color.Yellow
            }

            MainCancelButton = New CSWF.Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Of the two buttons, only Save is marked IsDataAction and placed in the security
            ' group. Close carries neither setting.
            MainSaveButton = New CSWF.Buttons.Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainSaveButton.ControlPermissions.SecurityGroup = "Client Invoices"



            ' Both combos are required and start Editable by design. At run time, DataBinder
            ' switches only the group combo's dependency permission, to Editable or Hidden
            ' depending on whether a client is selected.
            ClientIDComboBox = New CSWF.ComboBoxes.ComboBox() With {
                .Name = "ClientIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            ClientIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
            ClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            ' The asterisk in each label caption matches IsRequired on its combo, so required
            ' fields are marked for the user.
            ClientIDComboBox_Label = New CSWF.Labels.Label() With {
                .Caption = "Client: *"
            }
            ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
            ClientInvoiceGroupIDComboBox = New CSWF.ComboBoxes.ComboBox() With {
                .Name = "ClientInvoiceGroupIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            ClientInvoiceGroupIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
            ClientInvoiceGroupIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            ClientInvoiceGroupIDComboBox_Label = New CSWF.Labels.Label() With {
                .Caption = "Invoice Group: *"
            }
            ClientInvoiceGroupIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
        End Sub

    End Class
End Namespace
