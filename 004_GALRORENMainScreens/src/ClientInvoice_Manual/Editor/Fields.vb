' Holds the controls and the invoice ID for the manual statement editor, which DataBinder reads
' and writes through the Configuration. The constructor builds the header labels, Save and Close
' buttons, and the client and PO reference inputs. Each button except Close, and each detail input
' and its label, is tied to the "Client Invoices" security group. The detail inputs also get a
' binary design permission type.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Main.Screens.ClientInvoice_Manual.Editor

Namespace ClientInvoice_Manual.Editor
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

#Region " Top Controls "
        Public Property HeaderPanelTitleLabel As Labels.Label
        Public Property HeaderPanelSubTitleLabel As Labels.Label
        Public Property HeaderPanelUserInfoLabel As Labels.Label
        Public Property AppScreenID As Integer? = 6066
        Public Property MainSaveButton As Buttons.Button
        Public Property MainCancelButton As Buttons.Button
#End Region

#Region " Scalar Fields "
        ''' <summary>
        ''' Nothing means a new statement: RefreshControls then fills no input values, and Main_Save
        ''' replaces it with the ID it gets back.
        ''' </summary>
        Public Property ClientInvoiceID As Integer? = Nothing
#End Region

#Region " Detail Fields "
        Public Property ClientIDComboBox_Label As Labels.Label
        Public Property ClientIDComboBox As ComboBoxes.ComboBox
        Public Property ClientPORefTextBox_Label As Labels.Label
        Public Property ClientPORefTextBox As NonMaskedTextBox
#End Region

#Region " Grids "
#End Region

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            ' Only the title gets a fixed caption; the subtitle is created with just a font and
            ' colour.
            HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Add Manual Statement"}
            HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}

            MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Save is flagged as a data action; Close is not, and only Close is given a Name.
            MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Client Invoices"

            ' Marked required, matching the asterisk in its label caption; its item list is
            ' supplied later by RefreshControls.
            ClientIDComboBox = New ComboBoxes.ComboBox With {.Name = "ClientIDComboBox", .IsRequired = True, .Height = 23}
            ClientIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
            ClientIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.BINARY
            ClientIDComboBox_Label = New Labels.Label With {.Caption = "Client: *"}
            ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
            ' The PO reference allows at most 20 characters; Main_Save sends its value as a
            ' string.
            ClientPORefTextBox = New NonMaskedTextBox With {.Name = "ClientPORefTextBox", .MaxLength = 20, .Height = 23}
            ClientPORefTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
            ClientPORefTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.BINARY
            ClientPORefTextBox_Label = New Labels.Label With {.Caption = "Client PO Ref:"}
            ClientPORefTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
        End Sub

    End Class
End Namespace
