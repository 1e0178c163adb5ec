' Connects the dispatch-load details screen's controls to their handlers: the constructor
' subscribes each event exposed by the configuration's Fields to a matching method on the same
' configuration's BusinessLogic. The class keeps no state of its own, because every subscription
' is stored on the control objects themselves. The configuration must already hold both Fields and
' BusinessLogic when the constructor runs.
Option Explicit On
Option Strict On

Namespace DispatchLoad.Details

    ''' <summary>
    ''' Only the constructor does any work, so the class is useful for the side effect of creating
    ''' it and not for any reference to it that is kept.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' If config, config.Fields or config.BusinessLogic is Nothing, the first AddHandler throws
        ''' a NullReferenceException and leaves later events unwired. Building a second Controller
        ''' on the same configuration subscribes every handler again, so each event then runs its
        ''' handler twice.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config
                ' Under Option Strict, every AddressOf target must fit the delegate of the event
                ' it is attached to, so changing a handler's parameters can make this constructor
                ' fail to compile.
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.DispatchLoadOrderSaveButton.Click, AddressOf .BusinessLogic.DispatchLoadOrderSaveButton_Click
                ' Both cancel buttons share one handler, so any difference in cancel behaviour
                ' between the two must be worked out inside CancelButton_Click.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.DispatchLoadOrderCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.EditStockLocation_AssignDispatchLoadButton.Click, AddressOf .BusinessLogic.EDITSTOCKLOCATION_ASSIGNDISPATCHLOADBUTTON_Click
                AddHandler .Fields.DispatchButton.Click, AddressOf .BusinessLogic.DispatchButton_Click
                AddHandler .Fields.CancelLoadButton.Click, AddressOf .BusinessLogic.CancelLoadButton_Click
                AddHandler .Fields.StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton.Click, AddressOf .BusinessLogic.StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton_Click
                AddHandler .Fields.SalesOrderLine_ExportDispatchLoad_AssetButton.Click, AddressOf .BusinessLogic.SalesOrderLine_ExportDispatchLoad_AssetButton_Click
                ' Each grid's button clicks and row double-clicks go to handlers specific to that
                ' grid.
                AddHandler .Fields.StockLocation_DispatchPalletGrid.ButtonClick, AddressOf .BusinessLogic.StockLocation_DispatchPalletGrid_ButtonClick
                AddHandler .Fields.StockLocation_DispatchPalletGrid.RowDoubleClick, AddressOf .BusinessLogic.StockLocation_DispatchPalletGrid_RowDoubleClick
                AddHandler .Fields.SalesOrderLineGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderLineGrid_ButtonClick
                AddHandler .Fields.SalesOrderLineGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderLineGrid_RowDoubleClick
                ' The order grid subscribes to six events, which include edits, loss of focus and
                ' editor setup, so it needs more handlers than the other two grids.
                AddHandler .Fields.DispatchLoadOrderGrid.ButtonClick, AddressOf .BusinessLogic.DispatchLoadOrderGrid_ButtonClick
                AddHandler .Fields.DispatchLoadOrderGrid.GridChanged, AddressOf .BusinessLogic.DispatchLoadOrderGrid_GridChanged
                AddHandler .Fields.DispatchLoadOrderGrid.Leave, AddressOf .BusinessLogic.DispatchLoadOrderGrid_Leave
                AddHandler .Fields.DispatchLoadOrderGrid.CellEditorInitialised, AddressOf .BusinessLogic.DispatchLoadOrderGrid_CellEditorInitialised
                AddHandler .Fields.DispatchLoadOrderGrid.RowClick, AddressOf .BusinessLogic.DispatchLoadOrderGrid_RowClick
                AddHandler .Fields.DispatchLoadOrderGrid.RowDoubleClick, AddressOf .BusinessLogic.DispatchLoadOrderGrid_RowDoubleClick
                ' Every filter combo box fires its handler on each change of its selected value.
                AddHandler .Fields.StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderLine_AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.SalesOrderLine_AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderLine_AssetModelIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.SalesOrderLine_DispatchToClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderLine_DispatchToClientIDFilterComboBox_SelectedValueChanged
                ' From here on, each header field is wired to a handler that runs on every change
                ' of its value, text or toggle state.
                AddHandler .Fields.DispatchDateDatePicker.ValueChanged, AddressOf .BusinessLogic.DispatchDateDatePicker_ValueChanged
                AddHandler .Fields.DriverNameTextBox.TextChanged, AddressOf .BusinessLogic.DriverNameTextBox_TextChanged
                AddHandler .Fields.HaulierBookingRefTextBox.TextChanged, AddressOf .BusinessLogic.HaulierBookingRefTextBox_TextChanged
                AddHandler .Fields.IsChargeableCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsChargeableCheckBox_ToggleStateChanged
                AddHandler .Fields.LoadTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LoadTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.VehicleRegTextBox.TextChanged, AddressOf .BusinessLogic.VehicleRegTextBox_TextChanged
                AddHandler .Fields.HaulierIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HaulierIDComboBox_SelectedValueChanged
            End With
        End Sub

    End Class
End Namespace
