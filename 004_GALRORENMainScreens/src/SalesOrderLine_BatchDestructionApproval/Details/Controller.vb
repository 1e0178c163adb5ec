' Connects the controls of a details screen to the methods that handle them: the constructor takes
' a Configuration and subscribes each control event exposed by its Fields to a handler on its
' BusinessLogic. The class keeps no state of its own, so all screen behaviour lives in
' BusinessLogic. The wiring runs once, when the Controller is constructed, so Fields and
' BusinessLogic must already be built and filled in on the config by then. Every filter control
' also sends its Enter key to the same handler as the filter button, so pressing Enter in any
' filter applies the whole filter.
Option Explicit On
Option Infer On

Namespace SalesOrderLine_BatchDestructionApproval.Details
	Public Class Controller
		''' <summary>
		''' Handlers are added here and never removed. Building a second Controller on the same
		''' Fields would attach a second set, and each event would then run its handler twice.
		''' </summary>
		Sub New(ByVal config As Configuration)
			' Each AddressOf binds to the BusinessLogic object that config holds at this moment.
			' If config.BusinessLogic is replaced later, these events keep calling the old object.
			With config
				'MainTabPageFields
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				' Cancel is routed to CancelButton_Click rather than a Main-prefixed handler. Any
				' rename in BusinessLogic must keep these names in step, since AddHandler is
				' checked at compile time.
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.ViewSalesOrderLine_BatchDestructionButton.Click, AddressOf .BusinessLogic.VIEWSALESORDERLINE_BATCHDESTRUCTIONBUTTON_Click
				AddHandler .Fields.EditExcelImport_DestructionApprovalButton.Click, AddressOf .BusinessLogic.EDITEXCELIMPORT_DESTRUCTIONAPPROVALBUTTON_Click
				AddHandler .Fields.EditDestructionApprovalImportButton.Click, AddressOf .BusinessLogic.EDITDESTRUCTIONAPPROVALIMPORTBUTTON_Click
				AddHandler .Fields.Main_AddSalesOrderLine_BatchDestructionApprovalButton.Click, AddressOf .BusinessLogic.Main_AddSalesOrderLine_BatchDestructionApprovalButton_Click
				'GridFields
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				' Grid events go to separate handlers, so an edit can reach the logic both through
				' CellValueChanged and GridChanged. Which one does the work is decided inside
				' BusinessLogic, not here.
				AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
				AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
				AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
				AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
				'FilterPanelFields
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
				'FilterFields
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
				' Each filter control follows the same pattern: a change event goes to its own
				' handler, and EnterKeyPressed goes to FilterButton_Click. For example, typing a
				' serial number and pressing Enter runs AssetSerialNoFilterTextBox_TextChanged for
				' the text, then the same filter action as clicking the filter button.
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.DestructionApprovedDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DestructionApprovedDateFilterDatePicker_ValueChanged
				' The date picker is the only filter with a Leave handler as well as a
				' value-change handler. Logic that depends on focus leaving the date belongs in
				' that handler.
				AddHandler .Fields.DestructionApprovedDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DestructionApprovedDateFilterDatePicker_Leave
				AddHandler .Fields.DestructionApprovedDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.HandlingUnitStockLocationNameFilterTextBox_TextChanged
				AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.StockCageStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameFilterTextBox_TextChanged
				AddHandler .Fields.StockCageStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
				' The sales order selector has a companion button with its own click handler,
				' separate from its text-change and Enter handlers. Enter still only triggers
				' filtering, not the button.
				AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
				AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.OriginatorClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginatorClientIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.OriginatorClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterAssetMatchTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.FilterAssetMatchTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
				AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetStatusIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompositeOwnerClientIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.CriticalFailureCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged
				' A new filter control added to Fields needs both lines here, its change handler
				' and its Enter mapping, or it will not take part in filtering from the keyboard.
				AddHandler .Fields.CriticalFailureCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			End With
		End Sub
	End Class
End Namespace
