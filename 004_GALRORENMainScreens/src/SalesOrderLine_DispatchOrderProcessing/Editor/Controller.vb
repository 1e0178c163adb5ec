' Connects the editor's control events to BusinessLogic handlers once, when the controller is
' constructed. It needs Configuration's Fields and BusinessLogic to exist already. It keeps no
' state of its own.
Imports RalnoRo.WinForms.Controls
Namespace SalesOrderLine_DispatchOrderProcessing.Editor
	Public Class Controller
		Public Sub New (config As Configuration)
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				AddHandler .Fields.Main_AddStockLocationButton.Click, AddressOf .BusinessLogic.Main_AddStockLocationButton_Click
				' The serial number and the new parent location each get a TextChanged handler and
				' a Validated handler. TextChanged fires on every edit, and Validated fires after
				' the control passes validation on losing focus.
				AddHandler .Fields.AssetSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoTextBox_TextChanged
				AddHandler .Fields.AssetSerialNoTextBox.Validated, AddressOf .BusinessLogic.AssetSerialNoTextBox_Validated
				AddHandler .Fields.LayerCountTextBox.TextChanged, AddressOf .BusinessLogic.LayerCountTextBox_TextChanged
				AddHandler .Fields.NewLayerStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.NewLayerStockLocationNameTextBox_TextChanged
				AddHandler .Fields.NewParentStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.NewParentStockLocationNameTextBox_TextChanged
				AddHandler .Fields.NewParentStockLocationNameTextBox.Validated, AddressOf .BusinessLogic.NewParentStockLocationNameTextBox_Validated
				AddHandler .Fields.SuggestedParentStockLocationFullNameTextBox.TextChanged, AddressOf .BusinessLogic.SuggestedParentStockLocationFullNameTextBox_TextChanged
			End With
		End Sub
	End Class
End Namespace
