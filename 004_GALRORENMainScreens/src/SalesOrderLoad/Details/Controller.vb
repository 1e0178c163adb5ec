' Routes user actions on the consignment load details screen into BusinessLogic by subscribing its
' handlers to control events in Fields when the Controller is constructed.
' Configuration.Initialise creates Fields and BusinessLogic before the Controller, and only
' creates the Controller while its field is Nothing, so both objects already exist here and each
' handler is attached once per Configuration instance.
Imports GALROREN.Common.Helpers
Namespace SalesOrderLoad.Details
Public Class Controller
  Public Sub New(config As GALROREN.Main.Screens.SalesOrderLoad.Details.Configuration)
    With config
      AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.CancelSalesOrderLoadButton.Click, AddressOf .BusinessLogic.CancelSalesOrderLoadButton_Click
      AddHandler .Fields.SalesOrder_AddSalesOrderButton.Click, AddressOf .BusinessLogic.SALESORDER_ADDSALESORDERBUTTON_Click
      ' The grid raises two separate events, one for its buttons and one for row double-clicks,
      ' and each has its own BusinessLogic handler.
      AddHandler .Fields.SalesOrderGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderGrid_ButtonClick
      AddHandler .Fields.SalesOrderGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderGrid_RowDoubleClick
      ' Each editable field's change event goes to its own handler: text boxes through
      ' TextChanged, both combo boxes through SelectedValueChanged and both date pickers through
      ' ValueChanged.
      AddHandler .Fields.DriverNameTextBox.TextChanged, AddressOf .BusinessLogic.DriverNameTextBox_TextChanged
      AddHandler .Fields.HaulierBookingRefTextBox.TextChanged, AddressOf .BusinessLogic.HaulierBookingRefTextBox_TextChanged
      AddHandler .Fields.LoadTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LoadTypeIDComboBox_SelectedValueChanged
      AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
      AddHandler .Fields.ScheduledCollectionDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledCollectionDateDatePicker_ValueChanged
      AddHandler .Fields.ScheduledDeliveryDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledDeliveryDateDatePicker_ValueChanged
      AddHandler .Fields.VehicleRegTextBox.TextChanged, AddressOf .BusinessLogic.VehicleRegTextBox_TextChanged
      AddHandler .Fields.HaulierIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HaulierIDComboBox_SelectedValueChanged
    End With

  End Sub

End Class
End Namespace
