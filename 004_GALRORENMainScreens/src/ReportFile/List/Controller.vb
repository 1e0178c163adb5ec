' Wires the list screen's buttons, grid and filter controls to handlers on the screen's business
' logic when it is constructed, and keeps no state of its own. Configuration.Initialise creates it
' after Fields and BusinessLogic, which this constructor reads. Pressing Enter in any date picker
' or combo-box filter runs the same handler as the Filter button.
Namespace ReportFile.List
    Public Class Controller

        ''' <summary>
        ''' Handlers are added once per Controller and nothing is detached here. A second Controller
        ''' on the same fields would make every event fire its handler twice.
        ''' </summary>
        Sub New(ByVal config As Configuration)
            With config
                ' ======================= Buttons - Add Event Handlers =============================
                AddHandler .Fields.GenerateReportFilesButton.Click, AddressOf .BusinessLogic.GenerateReportFilesButton_Click

                ' ======================= Grids - Add Event Handlers ===============================
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' ======================= Filters and buttons - Add Event Handlers ===============================
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                '============ Main Filters - Filter Panel, Content Panel ============
                AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
                AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
                AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
                AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
                AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.ReportTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReportTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ReportTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The check-box filters only react to toggle changes and have no Enter-key
                ' shortcut to apply the filter.
                AddHandler .Fields.IsMonthFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsMonthFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsWeekFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWeekFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged

            End With
        End Sub
    End Class
End Namespace
