Namespace SalesOrderLine_MissingFileRefID.List

    ''' <summary>
    ''' Only wires control events to BusinessLogic handlers and keeps no state. No handler is
    ''' removed here, so each new Controller adds another full set.
    ''' </summary>
    Public Class Controller

#Region "Constructors"

        ''' <summary>
        ''' The constructor uses config only to reach its Fields and BusinessLogic and stores no
        ''' reference to it. Each AddressOf binds the BusinessLogic instance itself, so the controls
        ''' keep that instance reachable for as long as they exist.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' Within the With block, .Fields and .BusinessLogic are read again at each AddHandler
            ' statement. The delegates therefore point at whatever objects config holds while this
            ' constructor runs, and assigning new objects to config later does not move these
            ' bindings.
            With config
                ' Fields and BusinessLogic must both exist before this constructor runs.
                AddHandler .Fields.AddSalesOrderLine_CheckInPhotoButton.Click, AddressOf .BusinessLogic.ADDSALESORDERLINE_CHECKINPHOTOBUTTON_Click

                '******************
                ' Filter Panel
                '******************
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' Clear, Collapse and Expand each have a dedicated handler, and no other control
                ' is bound to those handlers here. Those actions are reachable only through their
                ' own buttons.
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' A combo box gets two bindings: one handler of its own for a change of selection,
                ' and the shared Filter handler for Enter.
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                ' Enter in any filter runs the same handler as the Filter button. A new filter
                ' control needs both its change handler and this Enter binding.
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' TextChanged fires on every keystroke, unlike the Enter binding that runs the
                ' filter.
                AddHandler .Fields.StockCageStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameFilterTextBox_TextChanged
                ' The cage name box gets the same pair as every other filter: its own handler for
                ' TextChanged and FilterButton_Click for Enter.
                AddHandler .Fields.StockCageStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The layer name box repeats the cage box's pair with its own TextChanged handler.
                AddHandler .Fields.StockLayerStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockLayerStockLocationNameFilterTextBox_TextChanged
                AddHandler .Fields.StockLayerStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The From and To pickers each take three bindings. Both ValueChanged and Leave
                ' have a separate handler per picker, so BusinessLogic is told which end of the
                ' date range was touched.
                AddHandler .Fields.CheckedInDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CheckedInDateFromFilterDatePicker_ValueChanged
                ' The date pickers also handle Leave, in addition to ValueChanged and Enter.
                AddHandler .Fields.CheckedInDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.CheckedInDateFromFilterDatePicker_Leave
                AddHandler .Fields.CheckedInDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The To picker mirrors the From picker's three bindings with its own handlers.
                AddHandler .Fields.CheckedInDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CheckedInDateToFilterDatePicker_ValueChanged
                AddHandler .Fields.CheckedInDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.CheckedInDateToFilterDatePicker_Leave
                AddHandler .Fields.CheckedInDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The remaining combo boxes follow the LocationID pattern, each with its own
                ' SelectedValueChanged handler.
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.AssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.OwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OwnerClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The serial-number box is the last filter bound and follows the text-box pattern.
                ' Within one Controller, each event gets exactly one handler. When several
                ' Controllers are built, .NET calls the handlers on an event in the order they
                ' were added.
                AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
                AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub

#End Region 'Constructors

    End Class

End Namespace
