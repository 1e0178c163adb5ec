Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Constants
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons

Namespace Contact.Editor

    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

#Region "Main Panel"

#Region "Header"

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

#End Region

#Region "Methods"

#Region "Constructors"
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Contact"
            }

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12.0F, False, False),
                .ForeColor = System.Drawing.Color.Yellow
            }

            Dim cancelButton As New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False} : MainCancelButton = cancelButton
            Dim saveButton As New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False} : MainSaveButton = saveButton
            MainSaveButton.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim deleteButton As New Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False} : MainDeleteButton = deleteButton
            MainDeleteButton.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim editaddressbutton As New Button() With {.Caption = ">>", .Name = "EditAddress", .Height = 23, .IsDataAction = True} : Main_EditAddressButton = editaddressbutton
            Main_EditAddressButton.ControlPermissions.SecurityGroup = "Clients"
            Dim newDepartmentTextBox As New NonMaskedTextBox() With {.Name = "DepartmentTextBox", .MaxLength = 50, .Height = 23} : DepartmentTextBox = newDepartmentTextBox
            DepartmentTextBox.ControlPermissions.SecurityGroup = "Client Contacts"
            DepartmentTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            DepartmentTextBox_Label = New Label() With {.Caption = "Department:"}
            DepartmentTextBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newEmailAddressTextBox As New NonMaskedTextBox() With {.Name = "EmailAddressTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23} : EmailAddressTextBox = newEmailAddressTextBox
            EmailAddressTextBox.ControlPermissions.SecurityGroup = "Client Contacts"
            EmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            EmailAddressTextBox_Label = New Label() With {.Caption = "Email Address: *"}
            EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newFaxNoTextBox As New NonMaskedTextBox() With {.Name = "FaxNoTextBox", .MaxLength = 25, .Height = 23} : FaxNoTextBox = newFaxNoTextBox
            FaxNoTextBox.ControlPermissions.SecurityGroup = "Client Contacts"
            FaxNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            FaxNoTextBox_Label = New Label() With {.Caption = "Fax No:"}
            FaxNoTextBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newFirstNameTextBox As New NonMaskedTextBox() With {.Name = "FirstNameTextBox", .MaxLength = 50, .Height = 23} : FirstNameTextBox = newFirstNameTextBox
            FirstNameTextBox.ControlPermissions.SecurityGroup = "Client Contacts"
            FirstNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            FirstNameTextBox_Label = New Label() With {.Caption = "First Name:"}
            FirstNameTextBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newIsActiveCheckBox As New CheckBox() With {.Name = "IsActiveCheckBox", .Height = 23} : IsActiveCheckBox = newIsActiveCheckBox
            IsActiveCheckBox.ControlPermissions.SecurityGroup = "Client Contacts"
            IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            IsActiveCheckBox_Label = New Label() With {.Caption = "Active?:"}
            IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newIsConsignmentSummaryRecipientCheckBox As New CheckBox() With {.Name = "IsConsignmentSummaryRecipientCheckBox", .Height = 23} : IsConsignmentSummaryRecipientCheckBox = newIsConsignmentSummaryRecipientCheckBox
            IsConsignmentSummaryRecipientCheckBox.ControlPermissions.SecurityGroup = "Client Contacts"
            IsConsignmentSummaryRecipientCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            IsConsignmentSummaryRecipientCheckBox_Label = New Label() With {.Caption = "Consignment Summary Notification?:"}
            IsConsignmentSummaryRecipientCheckBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newIsForeignAssetRecipientCheckBox As New CheckBox() With {.Name = "IsForeignAssetRecipientCheckBox", .Height = 23} : IsForeignAssetRecipientCheckBox = newIsForeignAssetRecipientCheckBox
            IsForeignAssetRecipientCheckBox.ControlPermissions.SecurityGroup = "Client Contacts"
            IsForeignAssetRecipientCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            If GALROREN.Common.Helpers.APSV.AppInstance = Enums.DBAppInstance.SynevanIC Then
                IsForeignAssetRecipientCheckBox.ControlPermissions.AppInstancePermissionType = PermissionType.ReadOnly
            End If
            IsForeignAssetRecipientCheckBox_Label = New Label() With {.Caption = "Foreign Asset Notification?:"}
            IsForeignAssetRecipientCheckBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newIsInvoiceRecipientCheckBox As New CheckBox() With {.Name = "IsInvoiceRecipientCheckBox", .Height = 23} : IsInvoiceRecipientCheckBox = newIsInvoiceRecipientCheckBox
            IsInvoiceRecipientCheckBox.ControlPermissions.SecurityGroup = "Client Contacts"
            IsInvoiceRecipientCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            IsInvoiceRecipientCheckBox_Label = New Label() With {.Caption = "Invoice Notification?:"}
            IsInvoiceRecipientCheckBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newIsKeyContactCheckBox As New CheckBox() With {.Name = "IsKeyContactCheckBox", .Height = 23} : IsKeyContactCheckBox = newIsKeyContactCheckBox
            IsKeyContactCheckBox.ControlPermissions.SecurityGroup = "Client Contacts"
            IsKeyContactCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            IsKeyContactCheckBox_Label = New Label() With {.Caption = "Key Contact?:"}
            IsKeyContactCheckBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newIsRepatAssetAllOwnerRecipientCheckBox As New CheckBox() With {.Name = "IsRepatAssetAllOwnerRecipientCheckBox", .Height = 23} : IsRepatAssetAllOwnerRecipientCheckBox = newIsRepatAssetAllOwnerRecipientCheckBox
            IsRepatAssetAllOwnerRecipientCheckBox.ControlPermissions.SecurityGroup = "Client Contacts"
            IsRepatAssetAllOwnerRecipientCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            IsRepatAssetAllOwnerRecipientCheckBox_Label = New Label() With {.Caption = "Repat Asset Industry List Notification?:"}
            IsRepatAssetAllOwnerRecipientCheckBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newIsRepatAssetSuggestedOwnerRecipientCheckBox As New CheckBox() With {.Name = "IsRepatAssetSuggestedOwnerRecipientCheckBox", .Height = 23} : IsRepatAssetSuggestedOwnerRecipientCheckBox = newIsRepatAssetSuggestedOwnerRecipientCheckBox
            IsRepatAssetSuggestedOwnerRecipientCheckBox.ControlPermissions.SecurityGroup = "Client Contacts"
            IsRepatAssetSuggestedOwnerRecipientCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            IsRepatAssetSuggestedOwnerRecipientCheckBox_Label = New Label() With {.Caption = "Repat Asset Suggested Owner Notification?:"}
            IsRepatAssetSuggestedOwnerRecipientCheckBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newIsStatementApprovalRecipientCheckBox As New CheckBox() With {.Name = "IsStatementApprovalRecipientCheckBox", .Height = 23} : IsStatementApprovalRecipientCheckBox = newIsStatementApprovalRecipientCheckBox
            IsStatementApprovalRecipientCheckBox.ControlPermissions.SecurityGroup = "Client Contacts"
            IsStatementApprovalRecipientCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            IsStatementApprovalRecipientCheckBox_Label = New Label() With {.Caption = "Statement Approval Notification?:"}
            IsStatementApprovalRecipientCheckBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newIsWEEECheckBox As New CheckBox() With {.Name = "IsWEEECheckBox", .Height = 23} : IsWEEECheckBox = newIsWEEECheckBox
            IsWEEECheckBox.ControlPermissions.SecurityGroup = "Client Contacts"
            IsWEEECheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            IsWEEECheckBox_Label = New Label() With {.Caption = "WEEE Contact?:"}
            IsWEEECheckBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newLastNameTextBox As New NonMaskedTextBox() With {.Name = "LastNameTextBox", .MaxLength = 50, .Height = 23} : LastNameTextBox = newLastNameTextBox
            LastNameTextBox.ControlPermissions.SecurityGroup = "Client Contacts"
            LastNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            LastNameTextBox_Label = New Label() With {.Caption = "Last Name:"}
            LastNameTextBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newMobilePhoneTextBox As New NonMaskedTextBox() With {.Name = "MobilePhoneTextBox", .MaxLength = 25, .Height = 23} : MobilePhoneTextBox = newMobilePhoneTextBox
            MobilePhoneTextBox.ControlPermissions.SecurityGroup = "Client Contacts"
            MobilePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            MobilePhoneTextBox_Label = New Label() With {.Caption = "Mobile Phone:"}
            MobilePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newNotesTextBox As New NonMaskedTextBox() With {.Name = "NotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23} : NotesTextBox = newNotesTextBox
            NotesTextBox.ControlPermissions.SecurityGroup = "Client Contacts"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            NotesTextBox_Label = New Label() With {.Caption = "Notes:"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newOfficePhoneTextBox As New NonMaskedTextBox() With {.Name = "OfficePhoneTextBox", .MaxLength = 25, .Height = 23} : OfficePhoneTextBox = newOfficePhoneTextBox
            OfficePhoneTextBox.ControlPermissions.SecurityGroup = "Client Contacts"
            OfficePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            OfficePhoneTextBox_Label = New Label() With {.Caption = "Office Phone:"}
            OfficePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newPositionTextBox As New NonMaskedTextBox() With {.Name = "PositionTextBox", .MaxLength = 50, .Height = 23} : PositionTextBox = newPositionTextBox
            PositionTextBox.ControlPermissions.SecurityGroup = "Client Contacts"
            PositionTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            PositionTextBox_Label = New Label() With {.Caption = "Position:"}
            PositionTextBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newTitleIDComboBox As New ComboBox() With {.Name = "TitleIDComboBox", .Height = 23} : TitleIDComboBox = newTitleIDComboBox
            TitleIDComboBox.ControlPermissions.SecurityGroup = "Client Contacts"
            TitleIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            TitleIDComboBox_Label = New Label() With {.Caption = "Title:"}
            TitleIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
            Dim newShortAddressTextBox As New NonMaskedTextBox() With {.Name = "ShortAddressTextBox", .Height = 23} : ShortAddressTextBox = newShortAddressTextBox
            ShortAddressTextBox.ControlPermissions.SecurityGroup = "Client Contacts"
            ShortAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ShortAddressTextBox_Label = New Label() With {.Caption = "Address:"}
            ShortAddressTextBox_Label.ControlPermissions.SecurityGroup = "Client Contacts"
        End Sub
#End Region

#End Region

#End Region

#Region "Fields"

#Region "Main"

        Public Property AppScreenID As System.Int32? = 4038
        Public Property AddressID As System.Int32? = Nothing
        Public Property ClientID As System.Int32? = Nothing
        Public Property ContactID As System.Int32? = Nothing
        Public Property ContactName As String = Nothing

#Region "Labels"
        Public Property DepartmentTextBox_Label As Label
        Public Property EmailAddressTextBox_Label As Label
        Public Property FaxNoTextBox_Label As Label
        Public Property FirstNameTextBox_Label As Label
        Public Property IsActiveCheckBox_Label As Label
        Public Property IsConsignmentSummaryRecipientCheckBox_Label As Label
        Public Property IsForeignAssetRecipientCheckBox_Label As Label
        Public Property IsInvoiceRecipientCheckBox_Label As Label
        Public Property IsKeyContactCheckBox_Label As Label
        Public Property IsRepatAssetAllOwnerRecipientCheckBox_Label As Label
        Public Property IsRepatAssetSuggestedOwnerRecipientCheckBox_Label As Label
        Public Property IsStatementApprovalRecipientCheckBox_Label As Label
        Public Property IsWEEECheckBox_Label As Label
        Public Property LastNameTextBox_Label As Label
        Public Property MobilePhoneTextBox_Label As Label
        Public Property NotesTextBox_Label As Label
        Public Property OfficePhoneTextBox_Label As Label
        Public Property PositionTextBox_Label As Label
        Public Property TitleIDComboBox_Label As Label
        Public Property ShortAddressTextBox_Label As Label
#End Region

#Region "Controls"
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property Main_EditAddressButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property DepartmentTextBox As NonMaskedTextBox
        Public Property EmailAddressTextBox As NonMaskedTextBox
        Public Property FaxNoTextBox As NonMaskedTextBox
        Public Property FirstNameTextBox As NonMaskedTextBox
        Public Property IsActiveCheckBox As CheckBox
        Public Property IsConsignmentSummaryRecipientCheckBox As CheckBox
        Public Property IsForeignAssetRecipientCheckBox As CheckBox
        Public Property IsInvoiceRecipientCheckBox As CheckBox
        Public Property IsKeyContactCheckBox As CheckBox
        Public Property IsRepatAssetAllOwnerRecipientCheckBox As CheckBox
        Public Property IsRepatAssetSuggestedOwnerRecipientCheckBox As CheckBox
        Public Property IsStatementApprovalRecipientCheckBox As CheckBox
        Public Property IsWEEECheckBox As CheckBox
        Public Property LastNameTextBox As NonMaskedTextBox
        Public Property MobilePhoneTextBox As NonMaskedTextBox
        Public Property NotesTextBox As NonMaskedTextBox
        Public Property OfficePhoneTextBox As NonMaskedTextBox
        Public Property PositionTextBox As NonMaskedTextBox
        Public Property TitleIDComboBox As ComboBox
        Public Property ShortAddressTextBox As NonMaskedTextBox
#End Region

#End Region

#End Region

#Region "Properties"

#Region "Screen"

#End Region

#End Region

    End Class

End Namespace
