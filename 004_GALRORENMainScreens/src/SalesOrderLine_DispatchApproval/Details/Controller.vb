' Connects every control on the dispatch approval details screen to its handler on the business
' logic object, so the screen reacts to user actions. The Controller keeps no state of its own.
' Its constructor reads the controls from config.Fields and binds each event to a method on
' config.BusinessLogic. Both must already be built when the constructor runs. After that, all work
' happens in the business logic as the events fire. Every filter control routes its Enter key to
' the same handler as the Filter button.
Namespace SalesOrderLine_DispatchApproval.Details
''' <summary>
''' The class has only a constructor. Creating an instance is what subscribes the handlers, and it
''' adds no RemoveHandler calls.
''' </summary>
Public Class Controller

#Region " Constructor "

  ''' <summary>
  ''' Each AddressOf captures the BusinessLogic instance that config holds at this moment. Replacing
  ''' config.BusinessLogic later does not move these subscriptions. A control in Fields that is
  ''' Nothing makes its AddHandler throw a NullReferenceException.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)

    With config

      ' Save and Cancel have separate handlers, and Cancel uses a generically named method. The
      ' three edit or approve buttons are wired one to one.
      AddHandler .Fields.SalesOrderLine_DispatchApprovalSaveButton.Click, AddressOf .BusinessLogic.SalesOrderLine_DispatchApprovalSaveButton_Click
      AddHandler .Fields.SalesOrderLine_DispatchApprovalCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.EditDispatchOrderButton.Click, AddressOf .BusinessLogic.EDITDISPATCHORDERBUTTON_Click
      AddHandler .Fields.EditSalesOrderLine_UndoDispatchApprovalButton.Click, AddressOf .BusinessLogic.EDITSALESORDERLINE_UNDODISPATCHAPPROVALBUTTON_Click
      AddHandler .Fields.SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton.Click, AddressOf .BusinessLogic.SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton_Click
      ' The grid exposes its own ButtonClick, GridChanged, CellValueChanged, RowClick and
      ' RowDoubleClick events. Each one goes to a handler named after that grid event, so in-grid
      ' edits and row selection are handled separately from the toolbar buttons.
      AddHandler .Fields.SalesOrderLine_DispatchApprovalGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderLine_DispatchApprovalGrid_ButtonClick
      AddHandler .Fields.SalesOrderLine_DispatchApprovalGrid.GridChanged, AddressOf .BusinessLogic.SalesOrderLine_DispatchApprovalGrid_GridChanged
      ' The grid is cast to Control here so that the handler attaches to the Leave event defined
      ' on the WinForms Control base. It fires when focus moves off the grid.
      AddHandler CType(.Fields.SalesOrderLine_DispatchApprovalGrid, Control).Leave, AddressOf .BusinessLogic.SalesOrderLine_DispatchApprovalGrid_Leave
      AddHandler .Fields.SalesOrderLine_DispatchApprovalGrid.CellValueChanged, AddressOf .BusinessLogic.SalesOrderLine_DispatchApprovalGrid_CellValueChanged
      AddHandler .Fields.SalesOrderLine_DispatchApprovalGrid.RowClick, AddressOf .BusinessLogic.SalesOrderLine_DispatchApprovalGrid_RowClick
      AddHandler .Fields.SalesOrderLine_DispatchApprovalGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderLine_DispatchApprovalGrid_RowDoubleClick

      ' Four buttons run, clear, collapse and expand the filter panel.
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

      ' Each filter combo box follows the same pattern. SelectedValueChanged goes to a handler
      ' specific to that box, and EnterKeyPressed goes to FilterButton_Click. Changing a value
      ' therefore triggers its own handler, while pressing Enter behaves exactly like clicking the
      ' Filter button.
      AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.OwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OwnerClientIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.OwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.WorkflowTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WorkflowTypeIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.WorkflowTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ModelGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ModelGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' For text filters, TextChanged fires on every keystroke and has its own handler. The shared
      ' filter runs only on Enter or the Filter button.
      AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.HandlingUnitStockLocationNameFilterTextBox_TextChanged
      AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.StockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameFilterTextBox_TextChanged
      AddHandler .Fields.StockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' The sales order selector has three bindings: its text, a separate picker button with its
      ' own click handler, and the Enter key routed to the filter.
      AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
      AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
      AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.FilterAssetMatchTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.FilterAssetMatchTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.FilterAssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetStatusIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.FilterAssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ReturnReasonIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReturnReasonIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ReturnReasonIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.FailureCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FailureCategoryIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.FailureCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.RepatAssetDecisionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RepatAssetDecisionIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.RepatAssetDecisionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
      AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' The two storage check boxes report ToggleStateChanged to separate handlers. They get no
      ' EnterKeyPressed binding, so they never start the filter directly.
      AddHandler .Fields.IsInStorageFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInStorageFilterCheckBox_ToggleStateChanged
      AddHandler .Fields.IsNotInStorageFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotInStorageFilterCheckBox_ToggleStateChanged

    End With

  End Sub

#End Region

End Class
End Namespace
