Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants

Namespace ClientInvoiceLine_Summary.List
''' <summary>
''' Wires every screen control event to its BusinessLogic handler. Fields and BusinessLogic must
''' already exist on the config.
''' </summary>
Public Class Controller

#Region "Constructors"

  ''' <summary>
  ''' All work happens in the constructor, and no reference to config is kept. Each AddressOf binds
  ''' to the BusinessLogic object that config holds at this moment, so replacing
  ''' config.BusinessLogic later does not redirect these events. Building a second Controller on the
  ''' same config attaches every handler again, so each event would then run its handler twice.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)

    ' Inside the With block, config is evaluated once, but .Fields and .BusinessLogic are read
    ' again on every statement.
    With config

      ' The refresh and export toolbar buttons each go to their own handler.
      AddHandler .Fields.RefreshClientInvoiceLineButton.Click, AddressOf .BusinessLogic.RefreshClientInvoiceLineButton_Click
      AddHandler .Fields.ExportClientInvoiceLine_SummaryButton.Click, AddressOf .BusinessLogic.ExportClientInvoiceLine_SummaryButton_Click
      ' The grid's ButtonClick and RowDoubleClick events are routed to two separate handlers.
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
      ' Control names and handler names differ here, so FilterPanelFilterButton maps to
      ' FilterButton_Click and FilterPanelClearButton maps to ClearFilterButton_Click. Search by
      ' handler name, not by control name.
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

      ' Each filter control gets a change handler followed by an Enter handler. A new filter
      ' control needs both lines to behave like the others.
      AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
      ' Pressing Enter in any filter control runs FilterButton_Click, the same as clicking the
      ' filter button.
      AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' Each date picker takes three handlers: ValueChanged, Leave and EnterKeyPressed.
      AddHandler .Fields.ProcessedFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ProcessedFromDateFilterDatePicker_ValueChanged
      ' Leave is subscribed through Control, so the handler is attached to the standard Windows
      ' Forms Leave event.
      AddHandler CType(.Fields.ProcessedFromDateFilterDatePicker, Control).Leave, AddressOf .BusinessLogic.ProcessedFromDateFilterDatePicker_Leave
      ' FilterButton_Click is bound to the filter button's Click and to every EnterKeyPressed
      ' event below. Changing its parameter list therefore affects all of these bindings at once.
      AddHandler .Fields.ProcessedFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' The to-date picker is wired in the same way as the from-date picker, each with its own
      ' handlers.
      AddHandler .Fields.ProcessedToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ProcessedToDateFilterDatePicker_ValueChanged
      AddHandler CType(.Fields.ProcessedToDateFilterDatePicker, Control).Leave, AddressOf .BusinessLogic.ProcessedToDateFilterDatePicker_Leave
      AddHandler .Fields.ProcessedToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.InvoiceLineTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InvoiceLineTypeIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.InvoiceLineTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' The invoice selector reacts to TextChanged, not SelectedValueChanged. Its button has a
      ' separate click handler.
      AddHandler .Fields.ClientInvoiceIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientInvoiceIDFilterSelector_TextChanged
      ' Clicking the selector's button does not go through the selector's own events. It has a
      ' separate control and handler.
      AddHandler .Fields.ClientInvoiceIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientInvoiceIDFilterSelector_Button_Click
      AddHandler .Fields.ClientInvoiceIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' From here down, each combo box follows the same change-then-Enter pattern, with its own
      ' SelectedValueChanged handler.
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
      ' The client price combo box is the last control that also submits the filter on Enter.
      AddHandler .Fields.ClientPriceIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientPriceIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ClientPriceIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' The two price check boxes each have their own ToggleStateChanged handler. No handler is
      ' removed here, so they live as long as the controls do.
      AddHandler .Fields.HasClientPriceFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasClientPriceFilterCheckBox_ToggleStateChanged
      ' This class only attaches the two price check box handlers. Any interplay between the check
      ' boxes is left to those handlers.
      AddHandler .Fields.HasNoClientPriceFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNoClientPriceFilterCheckBox_ToggleStateChanged

    End With

  End Sub

#End Region

End Class
End Namespace
