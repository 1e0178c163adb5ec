' Creates and holds the controls for the editor screen that adds a debit line to a client invoice:
' header labels, Save and Close buttons, and four required inputs, each paired with a caption
' label. The constructor builds every control with its styling, input limits and permission
' settings, and the public properties expose them through IFields to the code that lays out and
' binds the screen. The ID and flag properties start as Nothing, so a new instance refers to no
' particular line or invoice until they are assigned.
Namespace ClientInvoiceDebitLine.Editor

Public Class Fields

	Implements RalnoRo.WinForms.Interfaces.IFields

	''' <summary>
	''' Set once by the constructor and not reassigned afterwards.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	'Data Fields'

	Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
	Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
	Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
	''' <summary>
	''' Nullable and writable, so this preset can be overwritten or cleared after construction.
	''' </summary>
	Public Property AppScreenID As Integer? = 6057

	Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

	''' <summary>
	''' All four context values default to Nothing, so code that reads them must handle the unset
	''' case.
	''' </summary>
	Public Property ClientInvoiceDebitLineID As Integer? = Nothing
	Public Property ClientInvoiceID As Integer? = Nothing
	Public Property IsFutureVersion As Boolean? = Nothing
	Public Property IsManual As Boolean? = Nothing

	Public Property DebitCreditInvoiceLineTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property DebitCreditInvoiceLineTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property DescriptionTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property DescriptionTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
	Public Property ItemPriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property ItemPriceTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
	Public Property ItemQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
	Public Property ItemQtyTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)


	Public Sub New(ByVal configuration As Configuration)
		_cfg = configuration

		' The title caption is fixed, while the subtitle has no caption and shows nothing until
		' one is assigned; HeaderPanelUserInfoLabel is not created here and stays Nothing after
		' construction.
		HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Add Debit Line"}
		HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}

		' The ampersand in each caption marks an Alt access key, C for Close and S for Save; both
		' buttons have DefaultTabStop set to False.
		MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
			.Name = "CancelButton",
			.Caption = "&Close",
			.Height = 29,
			.DefaultTabStop = False
		}
		MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
			.IsDataAction = True,
			.Caption = "&Save",
			.Height = 29,
			.DefaultTabStop = False
		}
		' The Save button is flagged as a data action and is the only button given the security
		' group.
		MainSaveButton.ControlPermissions.SecurityGroup = "Client Invoices"

		DebitCreditInvoiceLineTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
			.Name = "DebitCreditInvoiceLineTypeIDComboBox",
			.IsRequired = True,
			.Height = 23
		}
		DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
		' Each input is marked required twice: IsRequired on the control and RequiredField as its
		' design permission type; the label's asterisk only shows this to the user.
		DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.RequiredField
		DebitCreditInvoiceLineTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Caption = "Debit Line Type: *"
		}
		DebitCreditInvoiceLineTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

		DescriptionTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
			.Name = "DescriptionTextBox",
			.IsRequired = True,
			.MaxLength = 250000,
			.IsMultiLine = True,
			.Height = 23
		}
		DescriptionTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
		DescriptionTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.RequiredField
		DescriptionTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Caption = "Description: *"
		}
		DescriptionTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

		' MaxLength 13 matches the digit count of the maximum value, since 1,000,000,000,000 has
		' 13 digits; "c2" shows a currency value with two decimals, so 12.5 appears as 12.50 with
		' the current culture's symbol.
		ItemPriceTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
			.Name = "ItemPriceTextBox",
			.IsRequired = True,
			.MinValue = 0,
			.MaxValue = 1000000000000D,
			.MaxLength = 13,
			.FormatString = "c2",
			.Height = 23
		}
		ItemPriceTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
		ItemPriceTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.RequiredField
		ItemPriceTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Caption = "Item Price: *"
		}
		ItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

		' The upper limit of 2,000,000,000 stays below the Integer maximum of 2,147,483,647; "n0"
		' shows whole numbers with group separators, so 1500 appears as 1,500 under en-US
		' formatting.
		ItemQtyTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
			.Name = "ItemQtyTextBox",
			.IsRequired = True,
			.MinValue = 0,
			.MaxValue = 2000000000,
			.MaxLength = 9,
			.FormatString = "n0",
			.Height = 23
		}
		ItemQtyTextBox.ControlPermissions.SecurityGroup = "Client Invoices"
		ItemQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.RequiredField
		ItemQtyTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Caption = "Item Qty: *"
		}
		ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"

	End Sub

End Class
End Namespace
