' Connects each control event on the screen's Fields to its handler on BusinessLogic, so the
' controls only raise events and BusinessLogic holds the responses. All wiring happens once, in
' the constructor. Configuration.Initialise builds Fields, DataBinder and BusinessLogic before it
' creates the Controller, and it only creates one when none exists, so each handler is attached a
' single time per Configuration.
Namespace StockLocation_StockLocation.List
Public Class Controller

    ''' <summary>
    ''' Wires up all Control/Event handler associations
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        ' Both .Fields and .BusinessLogic are read here, so a Controller built before they exist
        ' fails. AddressOf binds to the BusinessLogic instance present at this moment.
        With config

            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ExportToExcelButton.Click, AddressOf .BusinessLogic.ExportToExcelButton_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            ' Enter in this filter control and in each filter control below goes to
            ' FilterButton_Click, so pressing Enter in a filter acts like clicking the Filter
            ' button.
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.StockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.StockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.LastStocktakeDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastStocktakeDateFromFilterDatePicker_ValueChanged
            ' Each date picker is wired for both ValueChanged and Leave, so its handlers run when
            ' the value changes and again when focus leaves it.
            AddHandler .Fields.LastStocktakeDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.LastStocktakeDateFromFilterDatePicker_Leave
            AddHandler .Fields.LastStocktakeDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.LastStocktakeDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastStocktakeDateToFilterDatePicker_ValueChanged
            AddHandler .Fields.LastStocktakeDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.LastStocktakeDateToFilterDatePicker_Leave
            AddHandler .Fields.LastStocktakeDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged

        End With

    End Sub


End Class
End Namespace
