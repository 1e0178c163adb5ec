' Holds a small read-only State value and the Controller that connects this screen's controls to
' BusinessLogic handlers. Controller does all its work in its constructor by reading config.Fields
' and config.BusinessLogic, so Configuration.Initialise must create both first, and it does. Every
' combo, selector, text and date filter routes EnterKeyPressed to FilterButton_Click, so pressing
' Enter in those filters acts like clicking Filter. The two price checkboxes get only a toggle
' handler.
Namespace ClientInvoiceLine.List
''' <summary>
''' State is immutable. The read-only auto-property is set once through its backing field, and a
''' default State reports False.
''' </summary>
Public Structure State
   Public ReadOnly Property HasNoGridData As Boolean

   Public Sub New(ByVal HasNoGridData As Boolean)

      _HasNoGridData = HasNoGridData

   End Sub

End Structure


''' <summary>
''' Controller keeps no reference to the configuration. The subscriptions last as long as the
''' controls, so building a second Controller on the same config would attach every handler twice.
''' </summary>
Public Class Controller

   Public Sub New(ByVal config As Configuration)

      With config

         ' Tab changes go to BusinessLogic.TabChanged, which gives tab switching its own path
         ' apart from Refresh.
         AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
         AddHandler .Fields.ExportClientInvoiceLineButton.Click, AddressOf .BusinessLogic.ExportClientInvoiceLineButton_Click
         ' Grid button clicks and row double-clicks are handled separately, so each action can be
         ' changed without affecting the other.
         AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
         AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
         'filter panel
         AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
         AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
         AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
         ' Filter controls follow a pattern: a value-change handler for the edit, plus
         ' EnterKeyPressed sent to the Filter click handler.
         AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
         AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.ClientInvoiceIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientInvoiceIDFilterSelector_TextChanged
         ' Each selector filter also has a companion button with its own Click handler, in
         ' addition to its text-change handler.
         AddHandler .Fields.ClientInvoiceIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientInvoiceIDFilterSelector_Button_Click
         AddHandler .Fields.ClientInvoiceIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.InvoiceLineTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InvoiceLineTypeIDFilterComboBox_SelectedValueChanged
         AddHandler .Fields.InvoiceLineTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         ' The date picker has a Leave handler alongside ValueChanged, so it can also react when
         ' focus moves away.
         AddHandler .Fields.ProcessedDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ProcessedDateFilterDatePicker_ValueChanged
         AddHandler .Fields.ProcessedDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ProcessedDateFilterDatePicker_Leave
         AddHandler .Fields.ProcessedDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HazardousBatteryConsignmentClientIDFilterComboBox_SelectedValueChanged
         AddHandler .Fields.HazardousBatteryConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
         AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
         AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.SmartMeterGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SmartMeterGroupIDFilterComboBox_SelectedValueChanged
         AddHandler .Fields.SmartMeterGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.HazardGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HazardGroupIDFilterComboBox_SelectedValueChanged
         AddHandler .Fields.HazardGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.ClientPriceIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientPriceIDFilterComboBox_SelectedValueChanged
         AddHandler .Fields.ClientPriceIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         ' These checkboxes react only to toggle changes. They have no Enter shortcut to run the
         ' filter.
         AddHandler .Fields.HasClientPriceFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasClientPriceFilterCheckBox_ToggleStateChanged
         AddHandler .Fields.HasNoClientPriceFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNoClientPriceFilterCheckBox_ToggleStateChanged
         AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
         AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
         AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
         AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
         AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.ClientInvoiceGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupIDFilterComboBox_SelectedValueChanged
         AddHandler .Fields.ClientInvoiceGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         ' Dispatch order number, dispatch load number and certificate number each get a Leave
         ' handler. The serial number and stock location text boxes do not.
         AddHandler .Fields.DispatchOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.DispatchOrderNoFilterTextBox_TextChanged
         AddHandler .Fields.DispatchOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.DispatchOrderNoFilterTextBox_Leave
         AddHandler .Fields.DispatchOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.DispatchLoadNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.DispatchLoadNoFilterTextBox_TextChanged
         AddHandler .Fields.DispatchLoadNoFilterTextBox.Leave, AddressOf .BusinessLogic.DispatchLoadNoFilterTextBox_Leave
         AddHandler .Fields.DispatchLoadNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.CertificateNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.CertificateNoFilterTextBox_TextChanged
         AddHandler .Fields.CertificateNoFilterTextBox.Leave, AddressOf .BusinessLogic.CertificateNoFilterTextBox_Leave
         AddHandler .Fields.CertificateNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.StockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameFilterTextBox_TextChanged
         AddHandler .Fields.StockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      End With

   End Sub

End Class
End Namespace
