Imports RalnoRo.WinForms.Base
Namespace ClientInvoiceSummaryLine_PendingList.List
''' <summary>
''' Routes every field event to BusinessLogic. Initialise creates a Controller only when none
''' exists, so handlers are not attached twice.
''' </summary>
Public Class Controller

	''' <summary>
	''' All wiring happens here and nothing is ever detached, so the handlers stay attached as long
	''' as the fields do; building a second Controller over the same config would attach every
	''' handler again and run each one twice per event.
	''' </summary>
	Public Sub New(ByVal config As Configuration)
		' Each event below gets exactly one handler, so the order of these lines does not decide
		' which handler runs first.
		With config
			AddHandler .Fields.ExportClientInvoiceSummaryLine_PendingListButton.Click, AddressOf .BusinessLogic.ExportClientInvoiceSummaryLine_PendingListButton_Click
			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

			' Collapse and expand are two separate buttons, each with its own handler rather than
			' one shared toggle.
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			' Every combo box filter gets two subscriptions, its own SelectedValueChanged handler
			' and the shared FilterButton_Click for Enter, so adding a new filter field needs both
			' lines here.
			AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
			' Pressing Enter in any filter runs the same handler as the Filter button.
			AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			' The sales order selector reacts to text edits, not a selected value. Its own button
			' opens the selection.
			AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
			AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
			' Enter in the selector's text also runs the filter, matching the combo boxes.
			AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.ClientInvoiceGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.ClientInvoiceGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.InvoiceLineTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InvoiceLineTypeIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.InvoiceLineTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			' The hazardous battery consignment client filter follows the same two-line pattern as
			' the other combo boxes.
			AddHandler .Fields.HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HazardousBatteryConsignmentClientIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.HazardousBatteryConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
		End With
	End Sub

End Class
End Namespace
