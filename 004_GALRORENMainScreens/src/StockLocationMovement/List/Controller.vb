' Connects control events on the list screen's Fields to handler methods on the same screen's
' BusinessLogic, all within the constructor. Each filter combo box, text box and date picker also
' sends EnterKeyPressed to FilterButton_Click, so pressing Enter in one of them acts like clicking
' Filter; the internal check box gets no Enter binding. The constructor reads config.Fields and
' config.BusinessLogic, so both must already exist when it runs. No handler is removed here, so
' building a second Controller over the same Fields would run each handler twice per event.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports GALROREN.Common
Imports RalnoRo.WinForms.Controls.MenuItems

Namespace StockLocationMovement.List

  ''' <summary>
  ''' Describes the events and logic code of a screen.
  ''' </summary>
  Public Class Controller

#Region " Public Methods "

    ''' <summary>
    ''' Configuration.Initialise builds this only when none exists yet, after Fields and
    ''' BusinessLogic have been created.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config

                ' The export button's click goes straight to the business-logic export handler.
                AddHandler .Fields.ExportStockLocationMovementReportButton.Click, AddressOf .BusinessLogic.ExportStockLocationMovementReportButton_Click

                ' Grid button clicks and row double-clicks each have their own handler.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' The four filter panel buttons map to filter, clear, collapse and expand
                ' handlers.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Combo boxes report SelectedValueChanged and text boxes report TextChanged, each
                ' to a handler of its own, paired with the shared Enter-to-filter binding.
                AddHandler .Fields.MovementTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MovementTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.MovementTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ItemStockLocationTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ItemStockLocationTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ItemStockLocationTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FromLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FromLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FromStockLocationStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromStockLocationStockLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FromStockLocationStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FromHandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.FromHandlingUnitStockLocationNameFilterTextBox_TextChanged
                AddHandler .Fields.FromHandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ToLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ToLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ToStockLocationStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToStockLocationStockLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ToStockLocationStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ToHandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.ToHandlingUnitStockLocationNameFilterTextBox_TextChanged
                AddHandler .Fields.ToHandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ItemStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.ItemStockLocationNameFilterTextBox_TextChanged
                AddHandler .Fields.ItemStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.PickListRefFilterTextBox.TextChanged, AddressOf .BusinessLogic.PickListRefFilterTextBox_TextChanged
                AddHandler .Fields.PickListRefFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StocktakeRefFilterTextBox.TextChanged, AddressOf .BusinessLogic.StocktakeRefFilterTextBox_TextChanged
                AddHandler .Fields.StocktakeRefFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.DispatchOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.DispatchOrderNoFilterTextBox_TextChanged
                ' The dispatch order number box also handles Leave, which no other text box here
                ' does.
                AddHandler .Fields.DispatchOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.DispatchOrderNoFilterTextBox_Leave
                AddHandler .Fields.DispatchOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StockCageOwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageOwnerClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockCageOwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The check box binds only ToggleStateChanged; it has no Enter-to-filter binding.
                AddHandler .Fields.IsInternalFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInternalFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.AddedByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AddedByUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AddedByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Each date picker binds ValueChanged, Leave and Enter, three events in all.
                AddHandler .Fields.AddedFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.AddedFromDateFilterDatePicker_ValueChanged
                AddHandler .Fields.AddedFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.AddedFromDateFilterDatePicker_Leave
                AddHandler .Fields.AddedFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AddedToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.AddedToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.AddedToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.AddedToDateFilterDatePicker_Leave
                AddHandler .Fields.AddedToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            End With
    End Sub

#End Region

  End Class

End Namespace
