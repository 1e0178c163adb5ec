' Builds the controls of the debit and credit invoice line type editor. These are the header
' labels, Save and Close buttons, and a caption label paired with an input for invoice type, NCR
' reference flag, line type name and nominal code. The constructor creates each of these controls
' once per instance and puts it in the "Client Invoices" security group. The input controls also
' get an Enabled design permission. The configuration passed in is kept in a read-only field, and
' every control is exposed as a property under the IFields contract.
Imports GALROREN.Common
Imports GALROREN.Main.AppData
Imports RalnoRo.WinForms.Security.SessionService

Namespace DebitCreditInvoiceLineType.Editor

    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Set only in the constructor and never reassigned afterwards.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Nullable screen identifier that defaults to 6054 for every new instance.
        ''' </summary>
        Property AppScreenID As Integer? = 6054

        Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Starts as Nothing, and nothing in this class assigns it, so a fresh instance refers to
        ''' no record.
        ''' </summary>
        Property DebitCreditInvoiceLineTypeID As Integer? = Nothing
        
        ''' <summary>
        ''' Each input below pairs with a caption label named the same with a _Label suffix; both
        ''' share the "Client Invoices" security group.
        ''' </summary>
        Public Property InvoiceTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property InvoiceTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property IsNCRRefReqCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsNCRRefReqCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property LineTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LineTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property NominalCodeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property NominalCodeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox


        ''' <summary>
        ''' Each block only configures its own control and reads no other, so their order can change
        ''' without effect.
        ''' </summary>
        Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Debit & Credit Line Type"
            }

            ' Styled like the title but one point smaller and in yellow; it gets no caption here.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' Kept out of the default tab order and not flagged as a data action or given a
            ' security group, unlike Save.
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' IsDataAction marks this button, and not Close, as the one that acts on data.
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' The Save button gets the security group but no DesignPermissionType, unlike the
            ' input controls.
            MainSaveButton.ControlPermissions.SecurityGroup = "Client Invoices"

            ' IsRequired is set on exactly the inputs whose caption ends in an asterisk (this
            ' combo and the line type name).
            InvoiceTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
               .Name = "InvoiceTypeIDComboBox",
               .IsRequired = True,
               .Height = 23
            }
            InvoiceTypeIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
            ' Input controls get Enabled as their design permission; labels only get the group.
            InvoiceTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            
            InvoiceTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Invoice Type: *"
            }
            InvoiceTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
            
            IsNCRRefReqCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
               .Name = "IsNCRRefReqCheckBox",
               .Height = 23
            }
            IsNCRRefReqCheckBox.ControlPermissions.SecurityGroup = "Client Invoices"
            IsNCRRefReqCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            
            IsNCRRefReqCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "NCR Ref Req?:"
            }
            IsNCRRefReqCheckBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
            
            ' MaxLength caps the required line type name at 50 characters.
            LineTypeNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
               .Name = "LineTypeNameTextBox",
               .IsRequired = True,
               .MaxLength = 50,
               .Height = 23
            }
            LineTypeNameTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
            LineTypeNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            
            LineTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Line Type: *"
            }
            LineTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
            
            ' No IsRequired here, so nominal code may be left empty, matching its caption without
            ' an asterisk.
            NominalCodeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
               .Name = "NominalCodeIDComboBox",
               .Height = 23
            }
            NominalCodeIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
            NominalCodeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            
            NominalCodeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Nominal Code:"
            }
            NominalCodeIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"
            
        End Sub


    End Class

End Namespace
