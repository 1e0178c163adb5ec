Namespace ErrorLog.List

  ''' <summary>
  ''' Wires the error log list's controls to its BusinessLogic handlers; Enter in a filter runs the
  ''' Filter button. Written after AssetCheckIn.List's controller.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Configuration.Initialise builds this only after Fields, DataBinder and BusinessLogic exist,
    ''' because every AddHandler below reads a control from config.Fields and a handler from
    ''' config.BusinessLogic. Initialise creates the Controller only while its field is Nothing, so
    ''' each handler is attached once; nothing here ever removes them.
    ''' </summary>
    Public Sub New(config As Configuration)

      With config
        ' The grid's button clicks, including the pinned EditErrorLogButton column, and its row
        ' double clicks both go to BusinessLogic.
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        ' Filter, Clear, Collapse and Expand are the four filter panel buttons Fields creates,
        ' each routed to its own handler.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
        AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
        ' EnterKeyPressed is routed to FilterButton_Click for every filter except the checkbox, so
        ' Enter in those filters acts like pressing Filter.
        AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
        AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
        AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' The combo box reacts to SelectedValueChanged and has no Leave handler.
        AddHandler .Fields.ErrorTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ErrorTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ErrorTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ErrorNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.ErrorNoFilterTextBox_TextChanged
        ' Leave handlers are attached only to the two date pickers and the three numeric text
        ' boxes; the combo box and the user name, web user name and search text boxes have none.
        AddHandler .Fields.ErrorNoFilterTextBox.Leave, AddressOf .BusinessLogic.ErrorNoFilterTextBox_Leave
        AddHandler .Fields.ErrorNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.UserNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.UserNameFilterTextBox_TextChanged
        AddHandler .Fields.UserNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.WebUserNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.WebUserNameFilterTextBox_TextChanged
        AddHandler .Fields.WebUserNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.MajorVersionFilterTextBox.TextChanged, AddressOf .BusinessLogic.MajorVersionFilterTextBox_TextChanged
        AddHandler .Fields.MajorVersionFilterTextBox.Leave, AddressOf .BusinessLogic.MajorVersionFilterTextBox_Leave
        AddHandler .Fields.MajorVersionFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.MinorVersionFilterTextBox.TextChanged, AddressOf .BusinessLogic.MinorVersionFilterTextBox_TextChanged
        AddHandler .Fields.MinorVersionFilterTextBox.Leave, AddressOf .BusinessLogic.MinorVersionFilterTextBox_Leave
        AddHandler .Fields.MinorVersionFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' The checkbox has only ToggleStateChanged, with no Enter binding, so Enter on it does not
        ' run the filter through this wiring.
        AddHandler .Fields.IsErrorFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsErrorFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With

    End Sub

  End Class
End Namespace
