' Wires the controls of a stock location and stock cage list screen to handler methods on the
' screen's business logic object, so the screen's behaviour lives in those handlers rather than
' here. The configuration passed in supplies both sides: its Fields expose the controls and its
' BusinessLogic exposes the handlers. All wiring happens once, in the constructor. The Controller
' keeps no reference to the configuration afterwards, so its only lasting effect is the set of
' event subscriptions held by the controls. The Filter button and the Enter key in every filter
' combo box, text box and date picker all lead to the same filter handler.
Namespace StockLocation_StockCage.List
    Public Class Controller
        ''' <summary>
        ''' Call this only after config.Fields has created its controls and config.BusinessLogic is
        ''' set, because AddHandler reads each control and each handler target at this moment. Each
        ''' handler needs a signature compatible with the event it is attached to. Building a second
        ''' Controller on the same configuration adds every subscription again, so each handler
        ''' would then run twice per event.
        ''' </summary>
        Sub New(config As Screens.StockLocation_StockCage.List.Configuration)
            ' The With block evaluates config once. .BusinessLogic is read at each AddressOf, and
            ' each delegate captures the instance returned at that moment, so replacing
            ' BusinessLogic later does not redirect these events.
            With config
                'COMPLEX CONTROL EVENTS
                AddHandler .Fields.AddStockLocation_StockCageButton.Click, AddressOf .BusinessLogic.ADDSTOCKLOCATION_STOCKCAGEBUTTON_Click
                ' The report export and the two asset storage buttons each map to their own
                ' handler, and none of these handlers is shared with another control.
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
                AddHandler .Fields.AssetStorage_AddButton.Click, AddressOf .BusinessLogic.AssetStorage_AddButton_Click
                AddHandler .Fields.AssetStorage_EndButton.Click, AddressOf .BusinessLogic.AssetStorage_EndButton_Click

                ' The grid raises its own ButtonClick and RowDoubleClick events rather than a
                ' plain Click, so these two handlers take the grid's own event argument types.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                'FILTER

                'FILTER - PANEL
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' Clear has its own handler rather than reusing FilterButton_Click, so whether
                ' clearing also reapplies the filter is decided inside that handler.
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' Collapse and Expand are separate buttons with separate handlers, so hiding and
                ' showing the filter panel is not a single toggle here.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                'FILTER - CONTROL EVENTS
                AddHandler .Fields.FilterStockLocationStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterStockLocationStatusIDFilterComboBox_SelectedValueChanged
                ' EnterKeyPressed on each filter combo box, text box and date picker is routed to
                ' FilterButton_Click. Pressing Enter in a filter field therefore applies the
                ' filter exactly as clicking the Filter button does, and the handler must accept
                ' this event's arguments as well as a button click's.
                AddHandler .Fields.FilterStockLocationStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Text boxes report edits through TextChanged, which fires on every change to the
                ' text, while combo boxes report through SelectedValueChanged.
                AddHandler .Fields.StockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameFilterTextBox_TextChanged
                AddHandler .Fields.StockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StockLocationStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationStockLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockLocationStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.HandlingUnitStockLocationNameFilterTextBox_TextChanged
                AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Check boxes subscribe only to ToggleStateChanged and get no Enter-key route to
                ' the filter handler.
                AddHandler .Fields.IsInternalFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInternalFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StockCageOwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageOwnerClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockCageOwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StockCageReturnReasonIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageReturnReasonIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockCageReturnReasonIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StockCageServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageServiceContractIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockCageServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.IsStockCageForeignAssetFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsStockCageForeignAssetFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsStockCageRepatriationFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsStockCageRepatriationFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.StockCageAssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageAssetModelIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockCageAssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StockCageModelGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageModelGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockCageModelGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StockCageAssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageAssetStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockCageAssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StockCageFailureCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageFailureCategoryIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockCageFailureCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Each date picker subscribes to three events: ValueChanged as its value changes,
                ' Leave when focus moves off the control, and EnterKeyPressed to apply the filter.
                AddHandler .Fields.AddedDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.AddedDateFilterDatePicker_ValueChanged
                AddHandler .Fields.AddedDateFilterDatePicker.Leave, AddressOf .BusinessLogic.AddedDateFilterDatePicker_Leave
                AddHandler .Fields.AddedDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The From and To pickers of each stocktake date range are wired independently.
                ' Nothing here ties one to the other, so any check that From comes before To
                ' belongs in their handlers.
                AddHandler .Fields.LastNonAssetAuditStocktakeDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastNonAssetAuditStocktakeDateFromFilterDatePicker_ValueChanged
                AddHandler .Fields.LastNonAssetAuditStocktakeDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.LastNonAssetAuditStocktakeDateFromFilterDatePicker_Leave
                AddHandler .Fields.LastNonAssetAuditStocktakeDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.LastNonAssetAuditStocktakeDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastNonAssetAuditStocktakeDateToFilterDatePicker_ValueChanged
                AddHandler .Fields.LastNonAssetAuditStocktakeDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.LastNonAssetAuditStocktakeDateToFilterDatePicker_Leave
                AddHandler .Fields.LastNonAssetAuditStocktakeDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.LastAssetAuditStocktakeDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastAssetAuditStocktakeDateFromFilterDatePicker_ValueChanged
                AddHandler .Fields.LastAssetAuditStocktakeDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.LastAssetAuditStocktakeDateFromFilterDatePicker_Leave
                AddHandler .Fields.LastAssetAuditStocktakeDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.LastAssetAuditStocktakeDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastAssetAuditStocktakeDateToFilterDatePicker_ValueChanged
                AddHandler .Fields.LastAssetAuditStocktakeDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.LastAssetAuditStocktakeDateToFilterDatePicker_Leave
                AddHandler .Fields.LastAssetAuditStocktakeDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' This active-state check box is the last subscription. A new filter control needs
                ' its own lines here, pointing to matching handlers on the business logic;
                ' otherwise the control has no effect.
                AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
            End With
        End Sub
    End Class
End Namespace
