' Connects the stocktake-asset editor's form controls to their handlers: the constructor reads the
' controls from `config.Fields` and the handler methods from `config.BusinessLogic`, then
' subscribes one to the other. The controller stores nothing itself, so once it is built, every
' click, text edit, validation and selection change on these controls goes straight to the
' business-logic object.
Imports System
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.MaskRules
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes

Namespace StocktakeAsset.Editor
Public Class Controller

	''' <summary>
	''' `config.Fields`, each referenced control and `config.BusinessLogic` must already exist, or
	''' the matching `AddHandler` throws `NullReferenceException`. Subscriptions add up, so building
	''' a second controller on the same `config` makes each handler run twice per event.
	''' </summary>
	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.Main_AddStockLocationButton.Click, AddressOf .BusinessLogic.Main_AddStockLocationButton_Click
			AddHandler .Fields.Main_AddPhotoButton.Click, AddressOf .BusinessLogic.Main_AddPhotoButton_Click
			AddHandler .Fields.Main_ViewPhotoButton.Click, AddressOf .BusinessLogic.Main_ViewPhotoButton_Click
			' The serial-number box has two handlers: `TextChanged` fires on every keystroke, and
			' `Validated` fires only after focus leaves and validation succeeds.
			AddHandler .Fields.AssetSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoTextBox_TextChanged
			AddHandler .Fields.AssetSerialNoTextBox.Validated, AddressOf .BusinessLogic.AssetSerialNoTextBox_Validated
			AddHandler .Fields.BadgeClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BadgeClientIDComboBox_SelectedValueChanged
			AddHandler .Fields.LabelClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LabelClientIDComboBox_SelectedValueChanged
			AddHandler .Fields.ManufacturerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDComboBox_SelectedValueChanged
			AddHandler .Fields.ManufacturerSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.ManufacturerSerialNoTextBox_TextChanged
			AddHandler .Fields.ManufactureYearComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufactureYearComboBox_SelectedValueChanged
			AddHandler .Fields.ModuleSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.ModuleSerialNoTextBox_TextChanged
			' This checkbox reports changes through `ToggleStateChanged`, not `CheckedChanged`.
			AddHandler .Fields.HasStocktakeAssetFileCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasStocktakeAssetFileCheckBox_ToggleStateChanged
			AddHandler .Fields.LayerCountTextBox.TextChanged, AddressOf .BusinessLogic.LayerCountTextBox_TextChanged
			AddHandler .Fields.ReSortParentStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.ReSortParentStockLocationNameTextBox_TextChanged
			' Like the asset serial number, the re-sort parent location name is handled both per
			' edit and once validation completes.
			AddHandler .Fields.ReSortParentStockLocationNameTextBox.Validated, AddressOf .BusinessLogic.ReSortParentStockLocationNameTextBox_Validated
			AddHandler .Fields.ReSortStockLayerStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.ReSortStockLayerStockLocationNameTextBox_TextChanged
			AddHandler .Fields.SuggestedParentStockLocationFullNameTextBox.TextChanged, AddressOf .BusinessLogic.SuggestedParentStockLocationFullNameTextBox_TextChanged
			AddHandler .Fields.AssetModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDComboBox_SelectedValueChanged
		End With
	End Sub

End Class
End Namespace
