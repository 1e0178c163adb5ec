' Connects the list screen's grid, filter buttons and filter inputs to BusinessLogic handlers, all
' in the constructor. The Configuration passed in must already hold Fields and BusinessLogic.
' Pressing Enter in any filter input runs the same handler as the Filter button. Handlers are
' attached once per instance, and Configuration creates only one instance.
Namespace RepatAssetAction.List
Public Class Controller

    Public Sub New(ByVal config As Configuration)

        With config

            'Grids
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            'Filter Panel
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            'Filter Fields
            AddHandler .Fields.ImportStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ImportStatusIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ImportStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.OwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OwnerClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.OwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.AddedDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.AddedDateFilterDatePicker_ValueChanged
            AddHandler .Fields.AddedDateFilterDatePicker.Leave, AddressOf .BusinessLogic.AddedDateFilterDatePicker_Leave
            AddHandler .Fields.AddedDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With

    End Sub

End Class
End Namespace
