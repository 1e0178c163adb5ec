Imports System
Imports RalnoRo.WinForms.Base

Namespace PickList.List
''' <summary>
''' Attaches every screen event to a BusinessLogic handler. config.Fields and config.BusinessLogic
''' must already exist. Each construction adds the handlers again, so build one per Configuration.
''' </summary>
Public Class Controller
#Region "Constructors"

    ''' <summary>
    ''' The constructor keeps no reference to config. Afterward the wiring lives only in the event
    ''' lists of the controls in config.Fields, each holding a delegate bound to the
    ''' config.BusinessLogic instance current at that moment. Nothing in this class ever removes
    ''' these handlers.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        ' With evaluates config once, but .Fields and .BusinessLogic are read afresh at each
        ' AddHandler. If either property changed partway through, the handlers would be split
        ' between two objects.
        With config

            ' AddPickList Button
            AddHandler .Fields.AddPickListButton.Click, AddressOf .BusinessLogic.ADDPICKLISTBUTTON_Click


            ' ExportPickListList Button
            AddHandler .Fields.ExportPickListListButton.Click, AddressOf .BusinessLogic.ExportPickListListButton_Click
            ' Grid
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            ' Double-clicking a grid row has its own handler, separate from grid button clicks.
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            ' Filter Panel
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            ' Clear, collapse and expand each get their own handler. Unlike the Enter key in the
            ' filter fields, none of them shares FilterButton_Click.
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            ' Filter fields
            AddHandler .Fields.FilterPickListStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterPickListStatusIDFilterComboBox_SelectedValueChanged
            ' Enter in any filter field runs the same handler as the Filter button, so pressing
            ' Enter applies the filters.
            AddHandler .Fields.FilterPickListStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' Text filters react to every TextChanged and combo filters to SelectedValueChanged.
            AddHandler .Fields.PickListRefFilterTextBox.TextChanged, AddressOf .BusinessLogic.PickListRefFilterTextBox_TextChanged
            ' This text box feeds two handlers: its own TextChanged handler on each edit and
            ' FilterButton_Click on Enter. Which runs first depends on when the control raises
            ' each event, not on the order of these lines.
            AddHandler .Fields.PickListRefFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' Location filters come in From and To pairs, each combo with its own
            ' SelectedValueChanged handler. Nothing here links a From combo to its To partner.
            AddHandler .Fields.FromLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromLocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FromLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FromStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromStockLocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FromStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ToLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToLocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ToLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ToStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToStockLocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ToStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The four stock location name boxes repeat the PickListRef pattern: one dedicated
            ' TextChanged handler per box, plus Enter routed to FilterButton_Click.
            AddHandler .Fields.FilterHandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.FilterHandlingUnitStockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.FilterHandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FilterStockCageStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.FilterStockCageStockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.FilterStockCageStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FilterDispatchPalletStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.FilterDispatchPalletStockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.FilterDispatchPalletStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FilterDeliveryPalletStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.FilterDeliveryPalletStockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.FilterDeliveryPalletStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' Editing the date and then leaving the picker runs the ValueChanged handler and then
            ' the Leave handler, both on the same BusinessLogic.
            AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
            ' Date pickers handle both ValueChanged and Leave, so leaving the control runs its own
            ' handler as well as value changes.
            AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
            AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' DateTo is wired exactly like DateFrom but to its own three handlers. A change to one
            ' picker's wiring does not carry over to the other.
            AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
            AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
            ' FilterButton_Click now handles Click from the Filter button and EnterKeyPressed from
            ' twelve filter controls. The sender it receives can therefore be any of these
            ' thirteen controls, and its signature has to fit both event delegates.
            AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With
    End Sub

#End Region

End Class
End Namespace
