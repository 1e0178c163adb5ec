' Connects events on the screen's controls to handler methods on BusinessLogic when the Controller
' is constructed, and keeps no state of its own. The Filter button, the Enter key in the date
' picker and the Enter key in the stock location text box all call the same FilterButton_Click
' handler.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace SalesOrderLine_BatchDestruction.Details

    Public Class Controller


        ''' <summary>
        ''' Requires config.Fields and config.BusinessLogic to exist already. This class adds
        ''' handlers and removes none.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config

                'Set EventHandlers
                AddHandler .Fields.Main_SalesOrderLine_DestroyAllButton.Click, AddressOf .BusinessLogic.Main_SalesOrderLine_DestroyAllButton_Click


                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick


                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' The date filter has separate handlers for a value change and for losing focus,
                ' plus the shared filter handler for Enter.
                AddHandler .Fields.DestroyedDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DestroyedDateFilterDatePicker_ValueChanged
                AddHandler .Fields.DestroyedDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DestroyedDateFilterDatePicker_Leave
                AddHandler .Fields.DestroyedDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.StockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameFilterTextBox_TextChanged
                AddHandler .Fields.StockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub


    End Class

End Namespace
