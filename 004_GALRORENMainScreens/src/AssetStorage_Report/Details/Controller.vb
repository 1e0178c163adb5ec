' Wires the screen's controls to BusinessLogic handlers. Each event of Fields is attached to the
' matching method, so all user actions go through BusinessLogic. Configuration creates this object
' after Fields and BusinessLogic exist and only once per Configuration. Each handler is therefore
' attached a single time. Pressing Enter in any of the five filter controls calls the same handler
' as the Filter button.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports Telerik.WinControls.UI

Namespace AssetStorage_Report.Details

    Public Class Controller
        Public Sub New(config As Configuration)
            With config
                ' Changing tabs runs BusinessLogic.TabChanged; Refresh itself reloads only the
                ' selected tab's grids.
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                AddHandler .Fields.ExportAssetStorageButton.Click, AddressOf .BusinessLogic.ExportAssetStorageButton_Click
                AddHandler .Fields.ExportAssetStorage_SummaryButton.Click, AddressOf .BusinessLogic.ExportAssetStorage_SummaryButton_Click
                ' Only the detail grid has button-click and double-click handlers; the summary
                ' grid gets none here.
                AddHandler .Fields.AssetStorageGrid.ButtonClick, AddressOf .BusinessLogic.AssetStorageGrid_ButtonClick
                AddHandler .Fields.AssetStorageGrid.RowDoubleClick, AddressOf .BusinessLogic.AssetStorageGrid_RowDoubleClick
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                ' The date pickers are cast to DateTimePicker to reach ValueChanged and
                ' EnterKeyPressed, and cast to Control to reach the standard Leave event.
                AddHandler CType(.Fields.FromDateFilterDatePicker, DateTimePicker).ValueChanged, AddressOf .BusinessLogic.FromDateFilterDatePicker_ValueChanged
                AddHandler CType(.Fields.FromDateFilterDatePicker, Control).Leave, AddressOf .BusinessLogic.FromDateFilterDatePicker_Leave
                AddHandler CType(.Fields.FromDateFilterDatePicker, DateTimePicker).EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler CType(.Fields.ToDateFilterDatePicker, DateTimePicker).ValueChanged, AddressOf .BusinessLogic.ToDateFilterDatePicker_ValueChanged
                AddHandler CType(.Fields.ToDateFilterDatePicker, Control).Leave, AddressOf .BusinessLogic.ToDateFilterDatePicker_Leave
                AddHandler CType(.Fields.ToDateFilterDatePicker, DateTimePicker).EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Each combo box reports selection changes to its own handler, while Enter goes to
                ' the shared filter handler.
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            End With
        End Sub
    End Class
End Namespace
