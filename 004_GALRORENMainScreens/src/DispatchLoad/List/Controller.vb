' Subscribes BusinessLogic handlers to the events of the controls in Fields, all inside the
' constructor. The class keeps no state of its own. Fields and BusinessLogic must already exist on
' the configuration, which Configuration.Initialise ensures by creating them before Controller.
' Because handlers are only added, each Controller built on the same Fields would attach them
' again; Initialise creates one only while none exists.
Option Strict On
Option Explicit On

Namespace DispatchLoad.List

  Public Class Controller

    ''' <summary>Wires up all UI control with their respoective events in the businss logic.</summary>
    Public Sub New(ByVal config As Configuration)

      With config

        ' Toolbar buttons map one-to-one to their handlers.
        AddHandler .Fields.AddDispatchLoadButton.Click, AddressOf .BusinessLogic.ADDDISPATCHLOADBUTTON_Click
        AddHandler .Fields.ExportDispatchLoadButton.Click, AddressOf .BusinessLogic.ExportDispatchLoadButton_Click

        ' The grid raises both button clicks within a row and row double-clicks, and each goes to
        ' its own handler.
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick


        ' Filter, clear, collapse and expand are the buttons on the filter panel.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        ' The text box reacts to edits and to losing focus. EnterKeyPressed reuses
        ' FilterButton_Click, so pressing Enter runs the same search as the filter button.
        AddHandler .Fields.DispatchLoadNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.DispatchLoadNoFilterTextBox_TextChanged
        AddHandler .Fields.DispatchLoadNoFilterTextBox.Leave, AddressOf .BusinessLogic.DispatchLoadNoFilterTextBox_Leave
        AddHandler .Fields.DispatchLoadNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        ' Each combo box reports value changes to its own handler and routes Enter to the search.
        AddHandler .Fields.FilterDispatchLoadStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterDispatchLoadStatusIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.FilterDispatchLoadStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.LoadTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LoadTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.LoadTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.HaulierIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HaulierIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.HaulierIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        ' The date pickers follow the text box's pattern: a change handler, a Leave handler, and
        ' Enter to search.
        AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
        AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
        AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
        AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
        AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' The chargeable check box is the only filter control without an Enter-key subscription
        ' here, so it triggers no search from the keyboard.
        AddHandler .Fields.IsChargeableFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsChargeableFilterCheckBox_ToggleStateChanged
      End With
    End Sub

  End Class

End Namespace
