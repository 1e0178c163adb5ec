' Connects the screen's buttons, grid events and filter controls to handlers on BusinessLogic. It
' runs once, from the Controller constructor, which Configuration.Initialise calls after Fields
' and BusinessLogic exist. Pressing Enter in either filter control is routed to the same handler
' as the Filter button.
Namespace FailureCategory.List
    Public Class Controller
        Public Sub New(ByVal config As Configuration)
            With config
                ' wire button event handlers
                AddHandler .Fields.AddFailureCategoryButton.Click, AddressOf .BusinessLogic.ADDFAILURECATEGORYBUTTON_Click
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
                ' wire the grid event handlers
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' wire the filter panel event
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' wire the filters'
                AddHandler .Fields.ServiceItemTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceItemTypeIDFilterComboBox_SelectedValueChanged
                ' Enter in the combo box and in the search text box both reuse FilterButton_Click,
                ' so every way of applying filters runs one code path.
                AddHandler .Fields.ServiceItemTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            End With
        End Sub
    End Class
End Namespace
