' Connects the screen's control events to handlers on the business logic, all inside the
' constructor. Save, cancel and add-stock-cage button clicks, text changes, combo box value
' changes, and the validation of two text boxes each go to their own handler. The instance keeps
' no reference to the configuration, and each construction adds the handlers again. A second
' Controller for the same configuration would therefore make every handler fire twice.
Namespace SalesOrderLine_WorkReq.Editor
Public Class Controller
	Sub New(ByVal config As Configuration)
		With config
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.Main_AddStockCageButton.Click, AddressOf .BusinessLogic.Main_AddStockCageButton_Click
			' Serial number and stock cage boxes get both a TextChanged and a Validated handler;
			' the other text boxes get TextChanged only.
			AddHandler .Fields.AssetSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoTextBox_TextChanged
			AddHandler .Fields.AssetSerialNoTextBox.Validated, AddressOf .BusinessLogic.AssetSerialNoTextBox_Validated
			AddHandler .Fields.LayerCountTextBox.TextChanged, AddressOf .BusinessLogic.LayerCountTextBox_TextChanged
			AddHandler .Fields.StockCageStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameTextBox_TextChanged
			AddHandler .Fields.StockCageStockLocationNameTextBox.Validated, AddressOf .BusinessLogic.StockCageStockLocationNameTextBox_Validated
			AddHandler .Fields.StockLayerStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockLayerStockLocationNameTextBox_TextChanged
			AddHandler .Fields.SuggestedParentStockLocationFullNameTextBox.TextChanged, AddressOf .BusinessLogic.SuggestedParentStockLocationFullNameTextBox_TextChanged
			AddHandler .Fields.CleanAtCheckInYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CleanAtCheckInYNAnswerIDComboBox_SelectedValueChanged
			AddHandler .Fields.NoOfCapsTextBox.TextChanged, AddressOf .BusinessLogic.NoOfCapsTextBox_TextChanged
			AddHandler .Fields.RepairAtCheckInYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RepairAtCheckInYNAnswerIDComboBox_SelectedValueChanged
			AddHandler .Fields.ReverseRepairYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReverseRepairYNAnswerIDComboBox_SelectedValueChanged
		End With
	End Sub
End Class
End Namespace
