' Connects the list screen's controls to their event handlers. The constructor takes one
' configuration object and subscribes each control exposed by its Fields to a method on its
' BusinessLogic. The controller keeps no fields of its own, so after construction all behaviour
' lives in the business logic object, which the controls reach only through these subscriptions.
' Filtering follows two paths: each filter control reports its own value change to a dedicated
' handler, while pressing Enter in any filter goes to the same handler as the Filter button. Both
' Fields and BusinessLogic must be set before the controller is created, or the first AddHandler
' throws a NullReferenceException.
Namespace SalesOrderLine_MoreWorkReq.List
Public Class Controller

  ''' <summary>
  ''' Every AddHandler below adds a new subscription and nothing here removes one, so creating a
  ''' second controller over the same configuration makes each handler run twice per event.
  ''' </summary>
  Public Sub New(config As Configuration)
    With config
      ' The add button and the export button each have a handler of their own that no other
      ' control shares.
      AddHandler .Fields.AddSalesOrderLine_WorkReqButton.Click, AddressOf .BusinessLogic.ADDSALESORDERLINE_WORKREQBUTTON_Click
      AddHandler .Fields.ExportToExcelButton.Click, AddressOf .BusinessLogic.ExportToExcelButton_Click

      'other grid events
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      ' The grid raises two separate events, a button click inside a row and a double click on a
      ' row, and each goes to its own handler.
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

      'filter panel
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      ' Clear, collapse and expand each get their own handler; only the Filter button's handler is
      ' reused, by the Enter key subscriptions below.
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

      'Filters
      AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
      ' Enter in this box runs FilterButton_Click, the same handler as the Filter button, so that
      ' method's parameters must fit both the Click and the EnterKeyPressed delegates.
      AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' Combo boxes report edits through SelectedValueChanged rather than text changes, each to a
      ' handler of its own.
      AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      
      AddHandler .Fields.InStockStockLocationStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InStockStockLocationStockLocationIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.InStockStockLocationStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.InStockHandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.InStockHandlingUnitStockLocationNameFilterTextBox_TextChanged
      AddHandler .Fields.InStockHandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.InStockStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.InStockStockLocationNameFilterTextBox_TextChanged
      AddHandler .Fields.InStockStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.InStockStockLocationNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.InStockStockLocationNoFilterTextBox_TextChanged
      ' Only this text box and the checked-in date picker also subscribe to Leave, which lets
      ' their handlers act when focus moves away as well as on each text change.
      AddHandler .Fields.InStockStockLocationNoFilterTextBox.Leave, AddressOf .BusinessLogic.InStockStockLocationNoFilterTextBox_Leave
      AddHandler .Fields.InStockStockLocationNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompositeOwnerClientIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.WorkflowTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WorkflowTypeIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.WorkflowTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ModelGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ModelGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.FilterAssetMatchTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.FilterAssetMatchTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.FilterAssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetStatusIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.FilterAssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ReturnReasonIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReturnReasonIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ReturnReasonIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' The date picker reports edits through ValueChanged, with Leave and Enter wired as for the
      ' stock location number box above.
      AddHandler .Fields.CheckedInDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CheckedInDateFilterDatePicker_ValueChanged
      AddHandler .Fields.CheckedInDateFilterDatePicker.Leave, AddressOf .BusinessLogic.CheckedInDateFilterDatePicker_Leave
      ' A new filter control needs the same pair of subscriptions as the others, a change handler
      ' plus Enter routed to FilterButton_Click, to behave like them.
      AddHandler .Fields.CheckedInDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
    End With
  End Sub

End Class
End Namespace
