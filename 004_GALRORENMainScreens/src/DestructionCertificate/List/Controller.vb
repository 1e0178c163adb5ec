' Connects the controls in Fields to handler methods on BusinessLogic when a Controller is
' constructed; the class keeps no state of its own. The sign button, the grid's button click and
' row double click, and the four filter panel buttons each get one handler. Each of the seven
' filter controls gets a change handler for its value, and three of them also get a Leave handler.
' Every filter control sends EnterKeyPressed to FilterButton_Click, so pressing Enter in any
' filter acts like the Filter button.
Namespace DestructionCertificate.List
  Public Class Controller
    Public Sub New(config As Configuration)
      ' Both config.Fields and config.BusinessLogic must already be set, since each AddHandler
      ' reads a control from one and a method from the other.
      With config

        ' Handlers are only added here and never removed, so building a second Controller on the
        ' same Fields would attach every handler twice.
        AddHandler .Fields.DestructionCertificate_SignButton.Click, AddressOf .BusinessLogic.DestructionCertificate_SignButton_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        ' Enter in the search box runs the same handler as the Filter button, alongside the
        ' TextChanged handler above.
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.DestructionCertificateStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DestructionCertificateStatusIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.DestructionCertificateStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DestroyedDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DestroyedDateFromFilterDatePicker_ValueChanged
        ' The date pickers handle both ValueChanged and Leave, so a change is seen while editing
        ' and again when focus moves away.
        AddHandler .Fields.DestroyedDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DestroyedDateFromFilterDatePicker_Leave
        AddHandler .Fields.DestroyedDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DestroyedDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DestroyedDateToFilterDatePicker_ValueChanged
        AddHandler .Fields.DestroyedDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DestroyedDateToFilterDatePicker_Leave
        AddHandler .Fields.DestroyedDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' Of the two text boxes, only the sales order number box also handles Leave; the search
        ' text box has no Leave handler.
        AddHandler .Fields.SalesOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.SalesOrderNoFilterTextBox_TextChanged
        AddHandler .Fields.SalesOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.SalesOrderNoFilterTextBox_Leave
        AddHandler .Fields.SalesOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


      End With
    End Sub

  End Class

End Namespace
