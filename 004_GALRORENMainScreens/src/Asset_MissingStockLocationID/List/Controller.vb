' Wires the screen's controls to their BusinessLogic handlers, all in the constructor, which
' Configuration.Initialise calls once after creating Fields and BusinessLogic. The export button,
' the two grid events and the four filter panel buttons get one handler each. Every filter input
' gets a change handler plus an EnterKeyPressed handler. All EnterKeyPressed events go to
' FilterButton_Click, so pressing Enter in any filter acts like pressing the filter button.
Imports RalnoRo.WinForms.Controls

Namespace Asset_MissingStockLocationID.List
    Public Class Controller
        Public Sub New(config As Configuration)
            ' Reads Fields and BusinessLogic through config, so both must already exist when this
            ' constructor runs. Otherwise the first AddHandler throws NullReferenceException.
            With config
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

                ' Grid button clicks and row double-clicks each go to their own handler.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                'Date Time Picker - LastProcessedDateFromFilterDatePicker
                AddHandler .Fields.LastProcessedDateFromFilterDatePicker.ValueChanged, New RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker.ValueChangedEventHandler(AddressOf .BusinessLogic.LastProcessedDateFromFilterDatePicker_ValueChanged)
                AddHandler .Fields.LastProcessedDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.LastProcessedDateFromFilterDatePicker_Leave
                ' Enter here reaches the same handler as the filter button, but the sender it
                ' receives is the date picker, not the button.
                AddHandler .Fields.LastProcessedDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Date Time Picker - LastProcessedDateToFilterDatePicker
                AddHandler .Fields.LastProcessedDateToFilterDatePicker.ValueChanged, New RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker.ValueChangedEventHandler(AddressOf .BusinessLogic.LastProcessedDateToFilterDatePicker_ValueChanged)
                AddHandler .Fields.LastProcessedDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.LastProcessedDateToFilterDatePicker_Leave
                AddHandler .Fields.LastProcessedDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Combo Box - LastProcessedByUIDFilterComboBox
                AddHandler .Fields.LastProcessedByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LastProcessedByUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LastProcessedByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Combo Box - LocationIDFilterComboBox
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Combo Box - AssetTypeIDFilterComboBox
                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Combo Box - AssetModelIDFilterComboBox
                AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Combo Box - ConsignmentClientIDFilterComboBox
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Combo Box - OwnerClientIDFilterComboBox
                AddHandler .Fields.OwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OwnerClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Combo Box - ServiceContractIDFilterComboBox
                AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Combo Box - WorkflowTypeIDFilterComboBox
                AddHandler .Fields.WorkflowTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WorkflowTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.WorkflowTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Combo Box - ModelGroupIDFilterComboBox
                AddHandler .Fields.ModelGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ModelGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Combo Box - FilterAssetStatusIDFilterComboBox
                AddHandler .Fields.FilterAssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterAssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Combo Box - ReturnReasonIDFilterComboBox
                AddHandler .Fields.ReturnReasonIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReturnReasonIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ReturnReasonIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                'Text Box - AssetSerialNoFilterTextBox
                AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
                AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With
        End Sub

    End Class
End Namespace
