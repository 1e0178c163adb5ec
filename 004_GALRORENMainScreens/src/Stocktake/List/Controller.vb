Namespace Stocktake.List
''' <summary>
''' Wires the stocktake list's controls to its BusinessLogic handlers, once, from the constructor.
''' Written after StockLocation_StockLocation.List.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Handlers are attached here and never detached; AddHandler does not skip duplicates, so
    ''' building two Controllers over one Configuration runs each handler twice per event.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        ' Each AddressOf binds to the BusinessLogic object that config holds at this moment, so
        ' replacing config.BusinessLogic later does not redirect these events.
        With config

            AddHandler .Fields.AddStocktakeButton.Click, AddressOf .BusinessLogic.ADDSTOCKTAKEBUTTON_Click

            ' The grid has two entry points: a button inside a row and a double-click on a row,
            ' each with its own handler.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            ' The View puts Clear and Filter together in the bottom row of the expanded filter
            ' column.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            ' The View puts Collapse in the expanded filter column and Expand in the collapsed
            ' one, which starts 0 px wide.
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            ' Pressing Enter in any filter runs the same search as the Filter button.
            AddHandler .Fields.StocktakeRefFilterTextBox.TextChanged, AddressOf .BusinessLogic.StocktakeRefFilterTextBox_TextChanged
            AddHandler .Fields.StocktakeRefFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Each filter pairs a change handler of its own with the shared Filter handler on
            ' Enter.
            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.StocktakeTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StocktakeTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.StocktakeTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.StocktakeStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StocktakeStatusIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.StocktakeStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Only the two date pickers also handle Leave, on top of their value-change and Enter
            ' handlers.
            AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
            AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
            AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
            AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
            AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With

    End Sub

End Class
End Namespace
