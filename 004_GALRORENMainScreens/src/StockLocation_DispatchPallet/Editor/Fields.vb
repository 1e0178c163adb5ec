Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common

Namespace StockLocation_DispatchPallet.Editor

	''' <summary>
	''' Builds every control of the screen once, together with the record IDs that are not shown.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Set only by the constructor and read-only afterwards.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Each control is created here and assigned to its property, so every control property
		''' except HeaderPanelUserInfoLabel holds an instance as soon as construction finishes. That
		''' label is never assigned in this class and stays Nothing.
		''' </summary>
		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			HeaderPanelTitleLabel = New Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Dispatch Pallet"}
			' The subtitle gets font and colour here but no caption, unlike the title above it,
			' whose caption is fixed.
			HeaderPanelSubTitleLabel = New Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}
			MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
			' Only the save button is flagged IsDataAction; both buttons share the 29-pixel height
			' and have DefaultTabStop turned off.
			MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			' The save button, inputs and labels share one security group, so their permissions
			' change together.
			MainSaveButton.ControlPermissions.SecurityGroup = "Dispatch Pallet Add"
			' Nine characters allow at most 999,999,999, below MaxValue; MinValue 0 is the bound
			' that Main_PreSave checks.
			LayerCountTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "LayerCountTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "d0", .Height = 23}
			LayerCountTextBox.ControlPermissions.SecurityGroup = "Dispatch Pallet Add"
			' The three inputs get the AutoHidden design permission type, but their labels get
			' only the security group.
			LayerCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AutoHidden
			' The trailing asterisk in each label caption matches IsRequired = True on the control
			' it labels.
			LayerCountTextBox_Label = New Labels.Label With {.Caption = "No of Layers: *"}
			LayerCountTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallet Add"
			' No items or data source are assigned to the combo box in this class.
			LocationIDComboBox = New ComboBoxes.ComboBox With {.Name = "LocationIDComboBox", .IsRequired = True, .Height = 23}
			LocationIDComboBox.ControlPermissions.SecurityGroup = "Dispatch Pallet Add"
			LocationIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AutoHidden
			LocationIDComboBox_Label = New Labels.Label With {.Caption = "Location: *"}
			LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallet Add"
			' Input is limited to 75 characters.
			ParentStockLocationNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ParentStockLocationNameTextBox", .IsRequired = True, .MaxLength = 75, .Height = 23}
			' The same pattern as the other inputs follows: required control, shared security
			' group, AutoHidden, then its starred label.
			ParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Pallet Add"
			ParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AutoHidden
			ParentStockLocationNameTextBox_Label = New Labels.Label With {.Caption = "Stock Location: *"}
			ParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Pallet Add"
		End Sub

		Public Property HeaderPanelTitleLabel As Labels.Label
		Public Property HeaderPanelSubTitleLabel As Labels.Label
		Public Property HeaderPanelUserInfoLabel As Labels.Label
		''' <summary>
		''' Nullable and settable, with 5647 as the initial value.
		''' </summary>
		Public Property AppScreenID As Integer? = 5647

		Public Property MainSaveButton As Buttons.Button
		Public Property MainCancelButton As Buttons.Button

		''' <summary>
		''' Not controls: StockLocationID stays Nothing until the first successful save.
		''' </summary>
		Public Property DispatchOrderID As Integer?
		Public Property StockLocationID As Integer?
		''' <summary>
		''' Each input property has a companion property with the _Label suffix, and the constructor
		''' creates and configures each pair together.
		''' </summary>
		Public Property LayerCountTextBox_Label As Labels.Label
		Public Property LayerCountTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
		Public Property LocationIDComboBox_Label As Labels.Label
		Public Property LocationIDComboBox As ComboBoxes.ComboBox
		Public Property ParentStockLocationNameTextBox_Label As Labels.Label
		Public Property ParentStockLocationNameTextBox As TextBoxes.NonMaskedTextBox


	End Class

End Namespace
