' Connects the buttons, grid and filter controls of an undo-dispatch-approval details screen to
' handler methods on the BusinessLogic object, so user actions are routed there. The constructor
' does all the wiring in one pass, taking both the controls (Fields) and the handlers from the
' same Configuration instance. The controller keeps no state of its own. Most filter inputs get a
' change handler plus an Enter-key handler that reuses FilterButton_Click, so pressing Enter in
' such a filter takes the same path as clicking the filter button.
Namespace SalesOrderLine_UndoDispatchApproval.Details
Public Class Controller
    ''' <summary>
    ''' Fields, BusinessLogic and every control named below must already exist when this runs,
    ''' because reaching an event on a Nothing member throws NullReferenceException. No
    ''' RemoveHandler is ever called, so building a second Controller on the same config would
    ''' attach each handler again, and each event would then invoke it twice.
    ''' </summary>
    Public Sub New(config As Configuration)

        With config
            ' Save and cancel each go to their own handler, so cancelling never passes through the
            ' save logic.
            AddHandler .Fields.SalesOrderLine_UndoDispatchApprovalSaveButton.Click, AddressOf .BusinessLogic.SalesOrderLine_UndoDispatchApprovalSaveButton_Click
            AddHandler .Fields.SalesOrderLine_UndoDispatchApprovalCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' The three edit buttons are wired one to one, each to a distinct handler.
            AddHandler .Fields.EditDispatchOrderButton.Click, AddressOf .BusinessLogic.EDITDISPATCHORDERBUTTON_Click
            AddHandler .Fields.EditExcelImport_UndoDispatchApprovalButton.Click, AddressOf .BusinessLogic.EDITEXCELIMPORT_UNDODISPATCHAPPROVALBUTTON_Click
            AddHandler .Fields.EditUndoDispatchApprovalImportButton.Click, AddressOf .BusinessLogic.EDITUNDODISPATCHAPPROVALIMPORTBUTTON_Click

            ' The undo-all button has its own handler, separate from the per-row grid events
            ' below.
            AddHandler .Fields.SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton.Click, AddressOf .BusinessLogic.SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton_Click

            ' The grid forwards five events: ButtonClick, GridChanged, Leave, CellValueChanged and
            ' RowClick. Editing a cell and then leaving the grid can therefore reach the handlers
            ' through more than one of these events.
            AddHandler .Fields.SalesOrderLine_UndoDispatchApprovalGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderLine_UndoDispatchApprovalGrid_ButtonClick
            AddHandler .Fields.SalesOrderLine_UndoDispatchApprovalGrid.GridChanged, AddressOf .BusinessLogic.SalesOrderLine_UndoDispatchApprovalGrid_GridChanged
            AddHandler .Fields.SalesOrderLine_UndoDispatchApprovalGrid.Leave, AddressOf .BusinessLogic.SalesOrderLine_UndoDispatchApprovalGrid_Leave
            AddHandler .Fields.SalesOrderLine_UndoDispatchApprovalGrid.CellValueChanged, AddressOf .BusinessLogic.SalesOrderLine_UndoDispatchApprovalGrid_CellValueChanged
            AddHandler .Fields.SalesOrderLine_UndoDispatchApprovalGrid.RowClick, AddressOf .BusinessLogic.SalesOrderLine_UndoDispatchApprovalGrid_RowClick

            ' The filter panel's filter, clear, collapse and expand buttons each map to their own
            ' handler.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
            ' Enter in this combo box calls FilterButton_Click directly, so a later change to that
            ' handler affects the button and every Enter-key binding below.
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.HandlingUnitStockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.StockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.StockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
            ' The sales order selector has a separate button handler in addition to its
            ' text-change and Enter-key handlers.
            AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
            AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.DispatchApprovedByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchApprovedByUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.DispatchApprovedByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.DispatchApprovedDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DispatchApprovedDateFilterDatePicker_ValueChanged
            ' Only this date picker also handles Leave, in addition to ValueChanged and Enter.
            ' Leaving it without changing the value still reaches the business logic.
            AddHandler .Fields.DispatchApprovedDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DispatchApprovedDateFilterDatePicker_Leave
            AddHandler .Fields.DispatchApprovedDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.CriticalFailureCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.CriticalFailureCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.RepatAssetDecisionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RepatAssetDecisionIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.RepatAssetDecisionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
            AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' Neither storage check box has an Enter-key binding. Toggling one reaches only its
            ' own ToggleStateChanged handler, and each box has its own handler.
            AddHandler .Fields.IsInStorageFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInStorageFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsNotInStorageFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotInStorageFilterCheckBox_ToggleStateChanged

        End With
    End Sub

End Class
End Namespace
