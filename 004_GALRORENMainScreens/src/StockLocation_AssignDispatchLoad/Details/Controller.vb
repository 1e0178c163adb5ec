' Connects the screen's controls to BusinessLogic handlers in its constructor: the action buttons,
' the grid's events, the filter-panel buttons and value changes on the filters. Pressing Enter in
' any of the four filter controls runs the same handler as the Filter button. It keeps no state,
' and both Fields and BusinessLogic must exist when it is built, which Initialise ensures by
' creating them first.
Option Explicit On 
Option Infer Off
Option Strict On
Imports CWC = RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.Classes
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls

Namespace StockLocation_AssignDispatchLoad.Details
Public Class Controller


    ''' <summary>
    ''' Handlers are added each time a Controller is constructed; Initialise creates one only when
    ''' none exists, so each event gets a single handler per configuration.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        'Create Controller Variables and wire up events
        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.EditDispatchLoadButton.Click, AddressOf .BusinessLogic.EDITDISPATCHLOADBUTTON_Click

            AddHandler .Fields.Main_AssignAllButton.Click, AddressOf .BusinessLogic.Main_AssignAllButton_Click




            ' Each of the six grid events has its own handler, covering button clicks, structural
            ' changes, cell edits, row clicks and focus leaving the grid.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click


            ' Each filter reports a change of value to its own handler, while Enter in that filter
            ' runs the filter directly.
            AddHandler .Fields.DispatchOrderIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchOrderIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.DispatchOrderIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.StockLocationStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationStockLocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.StockLocationStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DispatchPalletStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.DispatchPalletStockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.DispatchPalletStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With

    End Sub

End Class
End Namespace
