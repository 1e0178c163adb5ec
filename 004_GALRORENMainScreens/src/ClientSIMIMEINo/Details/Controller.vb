' Connects each control event on the screen's Fields to its handler on BusinessLogic and keeps no
' state of its own. It must be constructed after both Fields and BusinessLogic exist, which
' Configuration.Initialise ensures. Because Initialise creates it only when missing, each
' subscription is added once per Configuration and is never removed here. Pressing Enter in the
' client combo box, the search text box or either date picker runs the same handler as the filter
' button.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TxnControls

Namespace ClientSIMIMEINo.Details
Public Class Controller

    Public Sub New(ByVal config As Configuration)
        With config

            ' Buttons

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            ' The save button has a Main-specific handler, while cancel uses the general
            ' CancelButton_Click.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ExportClientSIMIMEIReportButton.Click, AddressOf .BusinessLogic.ExportClientSIMIMEIReportButton_Click
            AddHandler .Fields.Main_EditExcelImport_ClientSIMIMEIButton.Click, AddressOf .BusinessLogic.MAIN_EDITEXCELIMPORT_CLIENTSIMIMEIBUTTON_Click
            AddHandler .Fields.Main_EditClientSIMIMEIButton.Click, AddressOf .BusinessLogic.MAIN_EDITCLIENTSIMIMEIBUTTON_Click

            ' Grid

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            ' Grid edits, focus loss and row clicks each go to their own handler, separate from
            ' the grid's button clicks.
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            ' Filter Panel

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            ' The collapse and expand buttons have separate handlers; collapse is only enabled
            ' while content is visible.
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
            AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
            ' Enter acts as a shortcut for the filter button.
            AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.UsedFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.UsedFromDateFilterDatePicker_ValueChanged
            ' Each date picker reports both value changes and leaving, so BusinessLogic can act on
            ' either.
            AddHandler .Fields.UsedFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.UsedFromDateFilterDatePicker_Leave
            AddHandler .Fields.UsedFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.UsedToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.UsedToDateFilterDatePicker_ValueChanged
            AddHandler .Fields.UsedToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.UsedToDateFilterDatePicker_Leave
            AddHandler .Fields.UsedToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The used and unused check boxes each report their own toggle changes.
            AddHandler .Fields.IsUsedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUsedFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsUnusedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUnusedFilterCheckBox_ToggleStateChanged

        End With
    End Sub

End Class
End Namespace
