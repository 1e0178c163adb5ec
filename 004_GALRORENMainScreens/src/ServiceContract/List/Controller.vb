' Wires the list screen's controls to BusinessLogic handlers when it is constructed, and keeps no
' state of its own. Enter in every filter box runs the same handler as the filter button. Value
' changes, toggles and text edits each have their own handler. Fields and BusinessLogic must
' already exist on the configuration, and each new Controller adds another set of handlers.
Namespace ServiceContract.List
Public Class Controller

	Public Sub New(config As Configuration)

		Dim c = config

		AddHandler c.Fields.AddServiceContractButton.Click, AddressOf c.BusinessLogic.ADDSERVICECONTRACTBUTTON_Click
		AddHandler c.Fields.ExportReportButton.Click, AddressOf c.BusinessLogic.ExportReportButton_Click
		' Grid button clicks and row double-clicks go to separate handlers.
		AddHandler c.Fields.Grid.ButtonClick, AddressOf c.BusinessLogic.Grid_ButtonClick
		AddHandler c.Fields.Grid.RowDoubleClick, AddressOf c.BusinessLogic.Grid_RowDoubleClick
		AddHandler c.Fields.FilterPanelFilterButton.Click, AddressOf c.BusinessLogic.FilterButton_Click
		AddHandler c.Fields.FilterPanelClearButton.Click, AddressOf c.BusinessLogic.ClearFilterButton_Click
		AddHandler c.Fields.FilterPanelCollapseButton.Click, AddressOf c.BusinessLogic.CollapseFilterButton_Click
		AddHandler c.Fields.FilterPanelExpandButton.Click, AddressOf c.BusinessLogic.ExpandFilterButton_Click
		AddHandler c.Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf c.BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
		' Pressing Enter in this combo box applies the filters just as the filter button does.
		AddHandler c.Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf c.BusinessLogic.FilterButton_Click
		AddHandler c.Fields.ServiceTypeIDFilterComboBox.SelectedValueChanged, AddressOf c.BusinessLogic.ServiceTypeIDFilterComboBox_SelectedValueChanged
		AddHandler c.Fields.ServiceTypeIDFilterComboBox.EnterKeyPressed, AddressOf c.BusinessLogic.FilterButton_Click
		AddHandler c.Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf c.BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
		AddHandler c.Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf c.BusinessLogic.FilterButton_Click
		AddHandler c.Fields.IsDefaultFilterCheckBox.ToggleStateChanged, AddressOf c.BusinessLogic.IsDefaultFilterCheckBox_ToggleStateChanged
		AddHandler c.Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf c.BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
		AddHandler c.Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf c.BusinessLogic.DBSearchTextFilterTextBox_TextChanged
		AddHandler c.Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf c.BusinessLogic.FilterButton_Click

	End Sub

End Class
End Namespace
