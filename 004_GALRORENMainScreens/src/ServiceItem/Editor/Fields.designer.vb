Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Interfaces
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers

Namespace ServiceItem.Editor
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

        Public Property AppScreenID As Integer? = 4043

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button

        Public Property ServiceContractID As Integer?
        Public Property ServiceItemFullName As String
        Public Property ServiceItemID As Integer?

        Public Property CanHaveSoftwareCode As Boolean?
        Public Property CanHaveTestResultDiff As Boolean?
        Public Property HasProcessedAssetServiceItem As Boolean?

        Public Property HasSoftwareCodeCheckBox_Label As Label
        Public Property HasSoftwareCodeCheckBox As CheckBox

        Public Property IsActiveCheckBox_Label As Label
        Public Property IsActiveCheckBox As CheckBox

        Public Property IsAutoDestructionApprovedOnCriticalFailCheckBox_Label As Label
        Public Property IsAutoDestructionApprovedOnCriticalFailCheckBox As CheckBox

        Public Property IsTestResultDiffCheckBox_Label As Label
        Public Property IsTestResultDiffCheckBox As CheckBox

        Public Property MaxTestResultDiffTextBox_Label As Label
        Public Property MaxTestResultDiffTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property MinTestResultDiffTextBox_Label As Label
        Public Property MinTestResultDiffTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property ServiceItemNameTextBox_Label As Label
        Public Property ServiceItemNameTextBox As NonMaskedTextBox

        Public Property ServiceItemTypeIDComboBox_Label As Label
        Public Property ServiceItemTypeIDComboBox As ComboBox

        Public Property InvoiceLineTypeIDComboBox_Label As Label
        Public Property InvoiceLineTypeIDComboBox As ComboBox

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Service Step"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

            MainDeleteButton = New Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "Service Contracts"

            HasSoftwareCodeCheckBox = New CheckBox() With {.Name = "HasSoftwareCodeCheckBox", .Height = 23}
            HasSoftwareCodeCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
            HasSoftwareCodeCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            HasSoftwareCodeCheckBox_Label = New Label() With {.Caption = "Requires Report Value/Code?:"}
            HasSoftwareCodeCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            IsActiveCheckBox = New CheckBox() With {.Name = "IsActiveCheckBox", .Height = 23}
            IsActiveCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
            IsActiveCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            IsActiveCheckBox_Label = New Label() With {.Caption = "Active?:"}
            IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            IsAutoDestructionApprovedOnCriticalFailCheckBox = New CheckBox() With {.Name = "IsAutoDestructionApprovedOnCriticalFailCheckBox", .Height = 23}
            IsAutoDestructionApprovedOnCriticalFailCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
            IsAutoDestructionApprovedOnCriticalFailCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            IsAutoDestructionApprovedOnCriticalFailCheckBox_Label = New Label() With {.Caption = "Approve Destruction on Critical Fail?:"}
            IsAutoDestructionApprovedOnCriticalFailCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            IsTestResultDiffCheckBox = New CheckBox() With {.Name = "IsTestResultDiffCheckBox", .Height = 23}
            IsTestResultDiffCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
            IsTestResultDiffCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            IsTestResultDiffCheckBox_Label = New Label() With {.Caption = "Requires Results Comparison?:"}
            IsTestResultDiffCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            MaxTestResultDiffTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "MaxTestResultDiffTextBox", .MinValue = -100000000000D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "g3", .Height = 23}
            MaxTestResultDiffTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
            MaxTestResultDiffTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            MaxTestResultDiffTextBox_Label = New Label() With {.Caption = "Max Diff?:"}
            MaxTestResultDiffTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            MinTestResultDiffTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "MinTestResultDiffTextBox", .MinValue = -100000000000D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "g3", .Height = 23}
            MinTestResultDiffTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
            MinTestResultDiffTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            MinTestResultDiffTextBox_Label = New Label() With {.Caption = "Min Diff to Pass?:"}
            MinTestResultDiffTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            ServiceItemNameTextBox = New NonMaskedTextBox With {.Name = "ServiceItemNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
            ServiceItemNameTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
            ServiceItemNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            ServiceItemNameTextBox_Label = New Label() With {.Caption = "Step Name: *"}
            ServiceItemNameTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            ServiceItemTypeIDComboBox = New ComboBox() With {.Name = "ServiceItemTypeIDComboBox", .IsRequired = True, .Height = 23}
            ServiceItemTypeIDComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
            ServiceItemTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            ServiceItemTypeIDComboBox_Label = New Label() With {.Caption = "Step Type: *"}
            ServiceItemTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

            InvoiceLineTypeIDComboBox = New ComboBox() With {.Name = "InvoiceLineTypeIDComboBox", .Height = 23}
            InvoiceLineTypeIDComboBox.ControlPermissions.SecurityGroup = "Service Contracts"
            InvoiceLineTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            InvoiceLineTypeIDComboBox_Label = New Label() With {.Caption = "Invoice as:"}
            InvoiceLineTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

        End Sub

    End Class

End Namespace
