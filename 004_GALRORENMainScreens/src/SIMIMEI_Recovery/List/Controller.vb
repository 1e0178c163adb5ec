' Connects the screen's toolbar and filter controls to handler methods on the BusinessLogic, so
' user actions reach the screen's rules. All wiring happens in the constructor, which needs the
' Configuration's Fields and BusinessLogic to exist already; Initialise creates both before the
' Controller. Pressing Enter in any filter control runs the same handler as the Filter button.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace SIMIMEI_Recovery.List
  Public Class Controller

    ''' <summary>
    ''' Handlers are added and never removed here; Initialise builds the Controller only while none
    ''' exists, so each handler is attached once.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config

        'Controller

        'Toolbar
        AddHandler .Fields.ExportToExcelButton.Click, AddressOf .BusinessLogic.ExportToExcelButton_Click

        'Filter Screen
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' Each date picker reports both ValueChanged and Leave, so BusinessLogic sees edits as
        ' they happen and again when focus moves away.
        AddHandler .Fields.RecoveryFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.RecoveryFromDateFilterDatePicker_ValueChanged
        AddHandler .Fields.RecoveryFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.RecoveryFromDateFilterDatePicker_Leave
        AddHandler .Fields.RecoveryFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.RecoveryToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.RecoveryToDateFilterDatePicker_ValueChanged
        AddHandler .Fields.RecoveryToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.RecoveryToDateFilterDatePicker_Leave
        AddHandler .Fields.RecoveryToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' Unlike the date pickers, the search box has no Leave handler.
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      End With
    End Sub

  End Class
End Namespace
