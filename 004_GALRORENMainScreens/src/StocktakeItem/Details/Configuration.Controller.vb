' Connects the screen's buttons, grid, filter controls and check boxes to handler methods on the
' business logic object, so every user action on this screen ends up in BusinessLogic. All wiring
' happens once, in the constructor, which reads both Fields and BusinessLogic from the
' Configuration passed in, so both must exist before a Controller is built; Initialise creates
' Fields first, then BusinessLogic, and the Controller after them.
Imports RalnoRo.WinForms.Controls.Buttons

Namespace StocktakeItem.Details
  Public Class Controller

    ''' <summary>
    ''' Initialise only builds a Controller when none exists yet, so each handler is attached once
    ''' per Configuration; building a second Controller on the same Configuration would make each
    ''' event run its handler twice.
    ''' </summary>
    Public Sub New(config As Configuration)

      With config

        AddHandler .Fields.StocktakeItemSaveButton.Click, AddressOf .BusinessLogic.StocktakeItemSaveButton_Click
        AddHandler .Fields.StocktakeItemCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.AddStocktakeItemButton.Click, AddressOf .BusinessLogic.ADDSTOCKTAKEITEMBUTTON_Click
        AddHandler .Fields.EditStocktakeStockLocation_StockLocationCompleteButton.Click, AddressOf .BusinessLogic.EDITSTOCKTAKESTOCKLOCATION_STOCKLOCATIONCOMPLETEBUTTON_Click
        AddHandler .Fields.StocktakeItemGrid.ButtonClick, AddressOf .BusinessLogic.StocktakeItemGrid_ButtonClick
        AddHandler .Fields.StocktakeItemGrid.GridChanged, AddressOf .BusinessLogic.StocktakeItemGrid_GridChanged
        AddHandler .Fields.StocktakeItemGrid.Leave, AddressOf .BusinessLogic.StocktakeItemGrid_Leave
        AddHandler .Fields.StocktakeItemGrid.RowClick, AddressOf .BusinessLogic.StocktakeItemGrid_RowClick
        AddHandler .Fields.StocktakeItemGrid.RowDoubleClick, AddressOf .BusinessLogic.StocktakeItemGrid_RowDoubleClick
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.StocktakeStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StocktakeStockLocationIDFilterComboBox_SelectedValueChanged
        ' Pressing Enter in the location combo box or in the name text box runs the same handler
        ' as the Filter button, so the filter can be applied from the keyboard; their value and
        ' text changes go to separate handlers.
        AddHandler .Fields.StocktakeStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ParentHandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.ParentHandlingUnitStockLocationNameFilterTextBox_TextChanged
        AddHandler .Fields.ParentHandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.IsRecentFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRecentFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsCurrentUserFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCurrentUserFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsAllPendingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAllPendingFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsAllNotPendingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAllNotPendingFilterCheckBox_ToggleStateChanged

      End With

    End Sub

  End Class
End Namespace
