' Wires the list screen's controls to BusinessLogic handlers once, in its constructor. It keeps no
' state of its own, so all behaviour lives in BusinessLogic. config.Fields and
' config.BusinessLogic must already exist when it is built, since AddressOf binds to that
' BusinessLogic instance.
Namespace SalesOrderLine_CheckInChange.List

  Public Class Controller

#Region "Constructors"

    Public Sub New(ByVal config As Configuration)

      With config

        'Main Menu
        AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

        'Grid
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

        'Filter Buttons
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        ' Clear, Collapse and Expand each have their own handler, while Filter applies the current
        ' filter values.
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        'Filters
        AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
        ' EnterKeyPressed on every filter control goes to the same FilterButton_Click as the
        ' Filter button, so pressing Enter in any filter applies the filters.
        AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
        ' The selector's button click is handled separately from edits to its text.
        AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
        AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.CheckedInDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CheckedInDateFromFilterDatePicker_ValueChanged
        ' Each date picker reacts both when its value changes and when focus leaves it, with
        ' separate handlers for the From and To dates.
        AddHandler .Fields.CheckedInDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.CheckedInDateFromFilterDatePicker_Leave
        AddHandler .Fields.CheckedInDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.CheckedInDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CheckedInDateToFilterDatePicker_ValueChanged
        AddHandler .Fields.CheckedInDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.CheckedInDateToFilterDatePicker_Leave
        AddHandler .Fields.CheckedInDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.IsServiceContractDiffFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsServiceContractDiffFilterCheckBox_ToggleStateChanged

      End With

    End Sub

#End Region

  End Class

End Namespace
