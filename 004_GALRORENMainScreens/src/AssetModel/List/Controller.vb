' Attaches the screen's control events to handler methods on the shared BusinessLogic instance,
' all in the constructor. The handlers are bound to the Fields and BusinessLogic already held by
' the configuration, so both must exist before this object is constructed;
' Configuration.Initialise creates them first.
Namespace AssetModel.List

    Public Class Controller

        ''' <summary>
        ''' No handler is removed here, so building a second Controller on the same configuration
        ''' would attach each handler again.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            With config
                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ExportToExcelButton.Click, AddressOf .BusinessLogic.ExportToExcelButton_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' The filter button's click and the Enter key in the name text box and in each of
                ' the three combo boxes all run the same FilterButton_Click handler.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Every filter control also reports its value or toggle changes to its own
                ' handler.
                AddHandler .Fields.AssetModelNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetModelNameFilterTextBox_TextChanged
                AddHandler .Fields.AssetModelNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.SmartMeterGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SmartMeterGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.SmartMeterGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.HazardGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HazardGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.HazardGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
            End With

        End Sub

    End Class

End Namespace
