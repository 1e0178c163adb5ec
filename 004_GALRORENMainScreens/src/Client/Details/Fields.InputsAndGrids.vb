' Declares, as part of a partial class in Client.Details implementing IFields, public
' auto-implemented properties that hold a screen's text boxes, combo boxes, check boxes, masked
' numeric boxes and grids. Most inputs are paired with a property of the same name plus a _Label
' suffix that holds a Label control. The declarations carry no logic, and each property is Nothing
' until a control is assigned to it.
Imports GALROREN.Main.Interfaces.Screens.Generic
Imports GALROREN.Main.Utility
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Main.Enums.Screen

Namespace Client.Details
Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    ''' <summary>
    ''' Unlike most inputs here, this text box has no matching _Label property, so code that expects
    ''' every input to have a label must handle its absence.
    ''' </summary>
    Property KeyContactPhoneTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Property TrackingCodePrefixTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property TrackingCodePrefixTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Property Address1TextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property Address1TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' Address2TextBox and Address3TextBox have no _Label properties, so only Address1TextBox among
    ''' the address lines has a label property.
    ''' </summary>
    Property Address2TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Property Address3TextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Property CountyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property CountyTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Property PostcodeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property PostcodeTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Property TownTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property TownTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Property AccountManagerUIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property AccountManagerUIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Property CreditDaysTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' CreditDaysTextBox is a MaskedNumericTextBox typed with Integer, as are the two statement
    ''' approval day boxes below, while every other text box in this class is a NonMaskedTextBox.
    ''' </summary>
    Property CreditDaysTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Property DefaultClientInvoiceGroupTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property DefaultClientInvoiceGroupTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Property InvoiceFooterTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property InvoiceFooterTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Property InvoiceFrequencyIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property InvoiceFrequencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Property IsInvoiceByInvoiceTypeCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The two check boxes also each get a separate _Label property.
    ''' </summary>
    Property IsInvoiceByInvoiceTypeCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Property IsPORefReqCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property IsPORefReqCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Property StatementApprovalFinalLimitDaysTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property StatementApprovalFinalLimitDaysTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Property StatementApprovalWarningDaysTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Property StatementApprovalWarningDaysTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    ''' <summary>
    ''' No grid from here to the end has a _Label counterpart, and all of them share the same Grid
    ''' type.
    ''' </summary>
    Property ClientTypeItemGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Property ContactGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Property ClientInvoiceLineTypeGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Property ClientInvoiceGroupGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Property ClientAssetModelGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Property ClientBadgeLabelGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Property ClientAssetTypeGrid As RalnoRo.WinForms.Controls.Grids.Grid
    ''' <summary>
    ''' These four grids form ModelGroup and ModelGroupItem pairs, one pair with the ForeignAsset
    ''' suffix and one with the RepatAsset suffix.
    ''' </summary>
    Property ModelGroup_ForeignAssetGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Property ModelGroupItem_ForeignAssetGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Property ModelGroup_RepatAssetGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Property ModelGroupItem_RepatAssetGrid As RalnoRo.WinForms.Controls.Grids.Grid

End Class
End Namespace
