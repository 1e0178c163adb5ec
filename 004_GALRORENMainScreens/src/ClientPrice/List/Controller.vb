' Connects the client price list screen's control events to handlers on BusinessLogic, all inside
' the constructor. It therefore needs the Configuration's Fields and BusinessLogic to exist
' already, which Initialise ensures by creating Controller after them. It wires toolbar buttons,
' grid events, filter panel buttons and each filter control. The date picker and every filter
' combo box route their Enter key to the same handler as the Filter button. Configuration builds
' it only once per instance, which keeps each handler attached a single time.
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Layout.Panels

Namespace ClientPrice.List

Public Class Controller

#Region "Constructor"

    Public Sub New(ByVal config As Configuration)
        With config

            ' GALROREN TOOLBAR

            ' Client Price
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            ' The grid's cancel button uses the general CancelButton_Click handler rather than a
            ' grid-specific one.
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.AddClientPriceButton.Click, AddressOf .BusinessLogic.ADDCLIENTPRICEBUTTON_Click
            AddHandler .Fields.AddClientPriceItemButton.Click, AddressOf .BusinessLogic.ADDCLIENTPRICEITEMBUTTON_Click
            AddHandler .Fields.ExportToExcelButton.Click, AddressOf .BusinessLogic.ExportToExcelButton_Click

            ' GRID TAB

            ' GRID
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            'FILTER PANEL
            ' Main
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click


            ' The date picker handles both ValueChanged and Leave, while the combo boxes handle
            ' only SelectedValueChanged.
            AddHandler .Fields.FromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.FromDateFilterDatePicker_ValueChanged
            AddHandler .Fields.FromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.FromDateFilterDatePicker_Leave
            ' Pressing Enter in the date picker applies the filter just as clicking the Filter
            ' button does.
            AddHandler .Fields.FromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.InvoiceLineTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InvoiceLineTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.InvoiceLineTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.SmartMeterGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SmartMeterGroupIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.SmartMeterGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.HazardGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HazardGroupIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.HazardGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The two check boxes get no Enter key binding; they react only through
            ' ToggleStateChanged.
            AddHandler .Fields.HasClientPriceItemFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasClientPriceItemFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.HasNoClientPriceItemFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNoClientPriceItemFilterCheckBox_ToggleStateChanged


        End With

    End Sub

#End Region

End Class

End Namespace
