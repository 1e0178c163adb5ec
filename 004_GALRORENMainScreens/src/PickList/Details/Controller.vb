' Wires the PickList details screen's tab, button, grid, combo box and text box events to handler
' methods on the screen's BusinessLogic, so user interaction on these controls is routed there. It
' keeps no state of its own. Configuration.Initialise creates it once, after Fields and
' BusinessLogic exist, and the subscriptions then last as long as the controls.
Namespace PickList.Details
Public Class Controller

#Region "NP_REGION : 20 : CONSTRUCTOR"
  ''' <summary>
  ''' The config's Fields and BusinessLogic must already be set when this runs. Each AddressOf binds
  ''' to the BusinessLogic instance current at this moment, so a later replacement of that instance
  ''' would leave these handlers on the old one. Initialise only creates a Controller when none
  ''' exists, so re-initialising the screen does not subscribe a second time.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)
    With config
      ' *** EVENT_HANDLER_TAB_CHANGE ***
      AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
      ' *** EVENT_HANDLER_BUTTON_CLICK ***
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      ' MainCancelButton goes to the generic CancelButton_Click, while PickList_CancelButton has
      ' its own handler. Refresh relabels that button "Cancel" or "Un-Cancel" depending on
      ' Fields.IsCancelled.
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.PickList_CancelButton.Click, AddressOf .BusinessLogic.PickList_CancelButton_Click
      AddHandler .Fields.PickList_AbortButton.Click, AddressOf .BusinessLogic.PickList_AbortButton_Click
      AddHandler .Fields.PickList_ConfirmButton.Click, AddressOf .BusinessLogic.PickList_ConfirmButton_Click
      AddHandler .Fields.PickList_CompleteButton.Click, AddressOf .BusinessLogic.PickList_CompleteButton_Click
      AddHandler .Fields.PrintLabelButton.Click, AddressOf .BusinessLogic.PrintLabelButton_Click
      AddHandler .Fields.PickListItem_AddPickListItemButton.Click, AddressOf .BusinessLogic.PICKLISTITEM_ADDPICKLISTITEMBUTTON_Click
      AddHandler .Fields.PickListItem_AddPickListItem_ReceivedButton.Click, AddressOf .BusinessLogic.PICKLISTITEM_ADDPICKLISTITEM_RECEIVEDBUTTON_Click
      AddHandler .Fields.PickListItem_AddPickListItem_UnexpectedButton.Click, AddressOf .BusinessLogic.PICKLISTITEM_ADDPICKLISTITEM_UNEXPECTEDBUTTON_Click
      AddHandler .Fields.PickListItem_ExportPickListItemListButton.Click, AddressOf .BusinessLogic.PickListItem_ExportPickListItemListButton_Click
      ' *** EVENT_HANDLER_GRID ***
      AddHandler .Fields.PickListItemGrid.ButtonClick, AddressOf .BusinessLogic.PickListItemGrid_ButtonClick
      AddHandler .Fields.PickListItemGrid.RowDoubleClick, AddressOf .BusinessLogic.PickListItemGrid_RowDoubleClick
      ' *** EVENT_HANDLER_COMBO_BOX_SELECT ***
      AddHandler .Fields.PickListItem_PickListItemStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PickListItem_PickListItemStatusIDFilterComboBox_SelectedValueChanged

      AddHandler .Fields.FromLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromLocationIDComboBox_SelectedValueChanged

      ' *** EVENT_HANDLER_TEXT_BOX_SELECT ***
      AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged

      AddHandler .Fields.ToLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToLocationIDComboBox_SelectedValueChanged

      AddHandler .Fields.VehicleRegTextBox.TextChanged, AddressOf .BusinessLogic.VehicleRegTextBox_TextChanged

      AddHandler .Fields.FromStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromStockLocationIDComboBox_SelectedValueChanged

      AddHandler .Fields.ToStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToStockLocationIDComboBox_SelectedValueChanged

    End With
  End Sub
#End Region
End Class
End Namespace
