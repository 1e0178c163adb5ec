' Connects the controls of a list screen to the methods that react to them, by subscribing handler
' methods to control events once, when the controller is built. The controls come from the Fields
' member and the handlers from the BusinessLogic member of the one Configuration passed in. The
' controller keeps no state and does no work after its constructor returns. Each text, combo or
' selector filter gets two subscriptions: its own value-change handler, and its Enter key routed
' to the filter button's handler, so pressing Enter in such a filter applies the filter.
Namespace Stocktake_StocktakeStockLocation.List
''' <summary>
''' Declares no fields, so it holds no reference to the configuration; the event subscriptions alone
''' link the controls to the business logic.
''' </summary>
Public Class Controller

	''' <summary>
	''' Fields and BusinessLogic must be set before this runs, because each AddressOf binds to the
	''' BusinessLogic instance present at that moment, and replacing it later would not redirect the
	''' events. Build one Controller per configuration, since each construction subscribes again and
	''' would make every event run its handler once more.
	''' </summary>
	Public Sub New(ByVal config As Configuration)

		With config

			AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
			AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

			AddHandler .Fields.SelectAllButton.Click, AddressOf .BusinessLogic.SelectAllButton_Click
			AddHandler .Fields.RefreshStockLocation_StockCageMixedAssetButton.Click, AddressOf .BusinessLogic.RefreshStockLocation_StockCageMixedAssetButton_Click
			' Each grid event here has exactly one subscriber in this constructor, so the order of
			' these AddHandler calls does not decide which handler runs first.
			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
			AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
			AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
			AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
			' FilterButton_Click is also the target of every EnterKeyPressed subscription below,
			' so a change to its signature or behaviour affects the filter button and all those
			' filters together.
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
			' From here each filter follows the same pattern: a handler specific to that control
			' for its value change, and EnterKeyPressed sent to FilterButton_Click. That handler
			' must therefore accept the arguments of these Enter events as well as those of a
			' button Click.
			AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.StockLocationStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationStockLocationIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.StockLocationStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.StocktakeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StocktakeIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.StocktakeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.HandlingUnitStockLocationNameFilterTextBox_TextChanged
			AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.StockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameFilterTextBox_TextChanged
			AddHandler .Fields.StockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterConsignmentClientIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.FilterConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			' Unlike the other filters, the sales order selector also has its own button, wired to
			' a separate handler, besides its text change and Enter key.
			AddHandler .Fields.FilterSalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.FilterSalesOrderIDFilterSelector_TextChanged
			AddHandler .Fields.FilterSalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.FilterSalesOrderIDFilterSelector_Button_Click
			AddHandler .Fields.FilterSalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterDispatchOrderIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterDispatchOrderIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.FilterDispatchOrderIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterServiceContractIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.FilterServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterAssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.FilterAssetSerialNoFilterTextBox_TextChanged
			AddHandler .Fields.FilterAssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			' Checkbox filters subscribe only to ToggleStateChanged and get no Enter key routing,
			' so toggling one reaches just its own handler.
			AddHandler .Fields.HasMixedAssetFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasMixedAssetFilterCheckBox_ToggleStateChanged
			AddHandler .Fields.HasMixedOwnerClientFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasMixedOwnerClientFilterCheckBox_ToggleStateChanged
			AddHandler .Fields.HasMixedConsignmentClientFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasMixedConsignmentClientFilterCheckBox_ToggleStateChanged
			AddHandler .Fields.HasMixedServiceContractFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasMixedServiceContractFilterCheckBox_ToggleStateChanged
			AddHandler .Fields.HasMixedAssetTypeFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasMixedAssetTypeFilterCheckBox_ToggleStateChanged
			AddHandler .Fields.HasMixedAssetModelFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasMixedAssetModelFilterCheckBox_ToggleStateChanged
			AddHandler .Fields.HasMixedAssetStatusFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasMixedAssetStatusFilterCheckBox_ToggleStateChanged
			AddHandler .Fields.HasMixedFailureCategoryFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasMixedFailureCategoryFilterCheckBox_ToggleStateChanged
			AddHandler .Fields.HasMixedForeignAssetFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasMixedForeignAssetFilterCheckBox_ToggleStateChanged
			AddHandler .Fields.HasMixedRepatriationFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasMixedRepatriationFilterCheckBox_ToggleStateChanged
			AddHandler .Fields.IsNotInternalFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotInternalFilterCheckBox_ToggleStateChanged
		End With

	End Sub

End Class
End Namespace
