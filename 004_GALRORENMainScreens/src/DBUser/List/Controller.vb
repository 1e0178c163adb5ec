Namespace DBUser.List

  ''' <summary>
  ''' Wires the users list's buttons, grid and filters to BusinessLogic; Enter in a filter runs the
  ''' Filter button. Written after ErrorLog.List's controller.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' With config reads Fields and BusinessLogic, so both must exist before this runs.
    ''' Configuration.Initialise builds this object only when none exists yet, so each handler is
    ''' attached once.
    ''' </summary>
    Public Sub New(config As Configuration)

      With config
        ' Each AddressOf binds to the BusinessLogic instance that exists now. A BusinessLogic
        ' created later would not receive these events.
        AddHandler .Fields.AddDBUserButton.Click, AddressOf .BusinessLogic.ADDDBUSERBUTTON_Click
        AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
        ' The grid's ButtonClick and RowDoubleClick go to separate handlers.
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        ' The filter panel's Filter, Clear, Collapse and Expand buttons each have their own
        ' handler in BusinessLogic.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.UserRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UserRoleIDFilterComboBox_SelectedValueChanged
        ' Enter in the role combo goes to the same handler as the Filter button's Click, so it
        ' filters exactly as a click does.
        AddHandler .Fields.UserRoleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.IsCompositeActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCompositeActiveFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsUseCase4AuthorisedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUseCase4AuthorisedFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        ' Enter in the search box is wired the same way, while its TextChanged keeps its own
        ' handler.
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With

    End Sub

  End Class
End Namespace
