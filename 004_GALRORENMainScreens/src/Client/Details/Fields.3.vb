Imports GALROREN.Main.Interfaces.Screens.Generic
Imports GALROREN.Main.Utility
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Main.Enums.Screen

Namespace Client.Details
Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    ''' <summary>
    ''' Every property here is auto-implemented with no initializer, so each one is Nothing until it
    ''' is assigned. Code reading these through IFields must not assume a control exists before
    ''' then. Each Implements clause binds the property to the IFields member of that name, and the
    ''' declared type must match that member's type exactly, so change the two together.
    ''' </summary>
    Property KeyContactPhoneTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements RalnoRo.WinForms.Interfaces.IFields.KeyContactPhoneTextBox
    ''' <summary>
    ''' Each _Label property stands beside the control whose name comes before the suffix. The label
    ''' and the control implement separate IFields members, so one can be removed or retyped without
    ''' touching the other.
    ''' </summary>
    Property TrackingCodePrefixTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.TrackingCodePrefixTextBox_Label
    Property TrackingCodePrefixTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements RalnoRo.WinForms.Interfaces.IFields.TrackingCodePrefixTextBox
    Property Address1TextBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.Address1TextBox_Label
    Property Address1TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements RalnoRo.WinForms.Interfaces.IFields.Address1TextBox
    ''' <summary>
    ''' Unlike Address1, this field and Address3 have no _Label property here, and neither does
    ''' KeyContactPhoneTextBox.
    ''' </summary>
    Property Address2TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements RalnoRo.WinForms.Interfaces.IFields.Address2TextBox
    Property Address3TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements RalnoRo.WinForms.Interfaces.IFields.Address3TextBox
    Property CountyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.CountyTextBox_Label
    Property CountyTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements RalnoRo.WinForms.Interfaces.IFields.CountyTextBox
    Property PostcodeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.PostcodeTextBox_Label
    Property PostcodeTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements RalnoRo.WinForms.Interfaces.IFields.PostcodeTextBox
    Property TownTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.TownTextBox_Label
    Property TownTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements RalnoRo.WinForms.Interfaces.IFields.TownTextBox
    Property AccountManagerUIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.AccountManagerUIDComboBox_Label
    Property AccountManagerUIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox Implements RalnoRo.WinForms.Interfaces.IFields.AccountManagerUIDComboBox
    Property CreditDaysTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.CreditDaysTextBox_Label
    ''' <summary>
    ''' The credit days and both statement approval day fields are MaskedNumericTextBox(Of Integer)
    ''' rather than NonMaskedTextBox. Changing the type argument changes the property type, so the
    ''' IFields member has to change with it.
    ''' </summary>
    Property CreditDaysTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) Implements RalnoRo.WinForms.Interfaces.IFields.CreditDaysTextBox
    Property DefaultClientInvoiceGroupTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.DefaultClientInvoiceGroupTypeIDComboBox_Label
    Property DefaultClientInvoiceGroupTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox Implements RalnoRo.WinForms.Interfaces.IFields.DefaultClientInvoiceGroupTypeIDComboBox
    Property InvoiceFooterTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.InvoiceFooterTextTextBox_Label
    Property InvoiceFooterTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Implements RalnoRo.WinForms.Interfaces.IFields.InvoiceFooterTextTextBox
    Property InvoiceFrequencyIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.InvoiceFrequencyIDComboBox_Label
    Property InvoiceFrequencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox Implements RalnoRo.WinForms.Interfaces.IFields.InvoiceFrequencyIDComboBox
    Property IsInvoiceByInvoiceTypeCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.IsInvoiceByInvoiceTypeCheckBox_Label
    Property IsInvoiceByInvoiceTypeCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox Implements RalnoRo.WinForms.Interfaces.IFields.IsInvoiceByInvoiceTypeCheckBox
    Property IsPORefReqCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.IsPORefReqCheckBox_Label
    Property IsPORefReqCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox Implements RalnoRo.WinForms.Interfaces.IFields.IsPORefReqCheckBox
    Property StatementApprovalFinalLimitDaysTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.StatementApprovalFinalLimitDaysTextBox_Label
    Property StatementApprovalFinalLimitDaysTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) Implements RalnoRo.WinForms.Interfaces.IFields.StatementApprovalFinalLimitDaysTextBox
    Property StatementApprovalWarningDaysTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.StatementApprovalWarningDaysTextBox_Label
    Property StatementApprovalWarningDaysTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) Implements RalnoRo.WinForms.Interfaces.IFields.StatementApprovalWarningDaysTextBox
    ''' <summary>
    ''' The grids from here down have no _Label partners in this class.
    ''' </summary>
    Property ClientTypeItemGrid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.ClientTypeItemGrid
    Property ContactGrid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.ContactGrid
    Property ClientInvoiceLineTypeGrid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.ClientInvoiceLineTypeGrid
    Property ClientInvoiceGroupGrid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.ClientInvoiceGroupGrid
    Property ClientAssetModelGrid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.ClientAssetModelGrid
    Property ClientBadgeLabelGrid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.ClientBadgeLabelGrid
    Property ClientAssetTypeGrid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.ClientAssetTypeGrid
    Property ModelGroup_ForeignAssetGrid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.ModelGroup_ForeignAssetGrid
    Property ModelGroupItem_ForeignAssetGrid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.ModelGroupItem_ForeignAssetGrid
    Property ModelGroup_RepatAssetGrid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.ModelGroup_RepatAssetGrid
    Property ModelGroupItem_RepatAssetGrid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.ModelGroupItem_RepatAssetGrid

End Class
End Namespace
