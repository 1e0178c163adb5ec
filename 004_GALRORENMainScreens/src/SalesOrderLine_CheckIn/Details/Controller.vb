' Connects the details screen's controls to their BusinessLogic handlers at construction time,
' leaving Configuration to hold the shared Fields and BusinessLogic objects.
Namespace SalesOrderLine_CheckIn.Details
Public Class Controller

#Region "Constructors"

  ''' <summary>
  ''' Needs config.Fields and config.BusinessLogic to be already created, and removes none of the
  ''' handlers it adds, so constructing a second Controller for the same Configuration would run
  ''' every handler twice per event. FilterButton_Click is attached to both the filter button's
  ''' Click and the location text box's EnterKeyPressed, so pressing Enter in that box filters
  ''' exactly as clicking the button does.
  ''' </summary>
  Public Sub New(config As  Configuration)
    With config
      AddHandler .Fields.AddSalesOrderLine_CheckInButton.Click, AddressOf .BusinessLogic.ADDSALESORDERLINE_CHECKINBUTTON_Click
      AddHandler .Fields.StockLocation_DeliveryPalletCheckInButton.Click, AddressOf .BusinessLogic.StockLocation_DeliveryPalletCheckInButton_Click
      AddHandler .Fields.UpdateSalesOrderMode_IsTriageCheckInAndProcessButton.Click, AddressOf .BusinessLogic.UpdateSalesOrderMode_IsTriageCheckInAndProcessButton_Click
      AddHandler .Fields.UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton.Click, AddressOf .BusinessLogic.UpdateSalesOrderMode_IsDisposalCheckInAndDestroyButton_Click
      AddHandler .Fields.UpdateSalesOrderMode_IsNotCheckInPhotoReqButton.Click, AddressOf .BusinessLogic.UpdateSalesOrderMode_IsNotCheckInPhotoReqButton_Click
      AddHandler .Fields.UpdateSalesOrderMode_IsGasRegulatorCheckInButton.Click, AddressOf .BusinessLogic.UpdateSalesOrderMode_IsGasRegulatorCheckInButton_Click
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
      AddHandler .Fields.DeliveryPalletStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryPalletStockLocationNameFilterTextBox_TextChanged
      AddHandler .Fields.DeliveryPalletStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.IsRecentFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRecentFilterCheckBox_ToggleStateChanged
      AddHandler .Fields.IsCurrentUserFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCurrentUserFilterCheckBox_ToggleStateChanged
    End With
  End Sub

#End Region 'Constructors

End Class 'Controller
End Namespace 'GALROREN.Main.Screens.SalesOrderLine_CheckIn.Details
