Namespace AssetServiceItem_CodeAndFailure.List


    ''' <summary>
    ''' Binds the screen's controls to BusinessLogic handlers. The constructor reads config.Fields
    ''' and config.BusinessLogic, so both must exist before it runs.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Each construction attaches every handler again, and AddHandler does not skip duplicates,
        ''' so building two Controllers over the same config makes each event run its handler twice;
        ''' nothing in this class detaches them.
        ''' </summary>
        Sub New(ByVal config As Configuration)

            ' The With block evaluates config once, but .Fields and .BusinessLogic are read again
            ' on every line; a Nothing config or member fails with a NullReferenceException at the
            ' first binding.
            With config

                ' AddressOf binds each delegate to the BusinessLogic instance present at this
                ' moment, so assigning a new object to config.BusinessLogic afterwards leaves
                ' these handlers on the old one.
                AddHandler .Fields.ExportAssetServiceItem_CodeAndFailureButton.Click, _
                 AddressOf .BusinessLogic.ExportAssetServiceItem_CodeAndFailureButton_Click

                ' FilterButton_Click ends up shared by twelve events, this Click plus eleven
                ' EnterKeyPressed bindings below, so any change to its signature or behaviour
                ' affects all of them.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' Collapse and Expand are separate buttons with separate handlers.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Every combo box filter pairs a SelectedValueChanged handler with an
                ' EnterKeyPressed binding to FilterButton_Click. Pressing Enter in a filter
                ' therefore runs the same handler as the Filter button.
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Each date picker has a ValueChanged and a Leave handler, so one edit can run
                ' both: first when the value changes, then again when focus moves away.
                AddHandler .Fields.ProcessedFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ProcessedFromDateFilterDatePicker_ValueChanged
                AddHandler .Fields.ProcessedFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ProcessedFromDateFilterDatePicker_Leave
                AddHandler .Fields.ProcessedFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The To picker is wired the same way as the From picker but to its own handlers;
                ' nothing here links the two dates, so any check on their order would sit in those
                ' handlers.
                AddHandler .Fields.ProcessedToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ProcessedToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.ProcessedToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ProcessedToDateFilterDatePicker_Leave
                AddHandler .Fields.ProcessedToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' From here to the status combo box, each filter follows the same two-line
                ' pattern, and a new combo filter needs both lines to support Enter.
                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ServiceItemTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceItemTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ServiceItemTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FailureCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FailureCategoryIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FailureCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.RepairSuccessYNAnswerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RepairSuccessYNAnswerIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.RepairSuccessYNAnswerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterAssetServiceItemStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetServiceItemStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterAssetServiceItemStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The serial number box reacts to TextChanged, so its handler runs on every edit.
                AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
                ' The text box's Enter binding is added after its TextChanged handler, but they
                ' are separate events, so the order of these two lines does not change when either
                ' runs.
                AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Unlike the other filters, the check boxes get no EnterKeyPressed binding to
                ' FilterButton_Click.
                AddHandler .Fields.IsInStockFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInStockFilterCheckBox_ToggleStateChanged
                ' This is the last binding, so all events are wired once the constructor returns,
                ' and no filter handler runs before then.
                AddHandler .Fields.IsLastFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsLastFilterCheckBox_ToggleStateChanged

            End With

        End Sub

    End Class

End Namespace
