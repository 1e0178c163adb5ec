' Connects the screen's buttons, grid events and filter-panel controls to handlers on
' BusinessLogic. All the work happens in the constructor, and the class keeps no state of its own.
' It must be built after the configuration's Fields and BusinessLogic exist, because each
' AddressOf binds to the BusinessLogic instance present at that moment. Every filter combo box,
' text box and the sales order selector also route the Enter key to FilterButton_Click, so
' pressing Enter runs the same path as clicking Filter.
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Main

Namespace SalesOrderLine_ServiceContractTransfer.Details
Public Class Controller

    ''' <summary>
    ''' Handlers are added once per Controller. Configuration creates a Controller only when none
    ''' exists, so repeated Initialise calls do not attach them twice.
    ''' </summary>
    Sub New(ByVal config As Configuration)
        With config
            'MAIN BUTTONS
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.EditSalesOrderButton.Click, AddressOf .BusinessLogic.EDITSALESORDERBUTTON_Click
            AddHandler .Fields.Main_SalesOrderTransferLine_AddAllButton.Click, AddressOf .BusinessLogic.Main_SalesOrderTransferLine_AddAllButton_Click
            'MAIN GRID
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            'FILTER PANEL
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            ' Each combo box pairs a selection-change handler with Enter mapped to the Filter
            ' handler. Selecting a value and running the filter are separate actions.
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FilterAssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetStatusIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterAssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.CurrentServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrentServiceContractIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.CurrentServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.CriticalFailureCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.CriticalFailureCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The sales order selector reacts to typed text, has its own lookup button, and also
            ' maps Enter to filtering.
            AddHandler .Fields.CurrentSalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.CurrentSalesOrderIDFilterSelector_TextChanged
            AddHandler .Fields.CurrentSalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.CurrentSalesOrderIDFilterSelector_Button_Click
            AddHandler .Fields.CurrentSalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' Text filters react to each text change, while Enter runs the filter.
            AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
            AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.StockCageStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.StockCageStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The checkbox has only a toggle handler. Unlike the other filter controls, it has no
            ' Enter binding to the Filter handler.
            AddHandler .Fields.IsNotPendingTransferFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotPendingTransferFilterCheckBox_ToggleStateChanged
        End With
    End Sub
End Class
End Namespace
