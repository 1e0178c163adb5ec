Namespace AssetPreCheckInItem_Full.List
    ''' <summary>
    ''' Wires control events to BusinessLogic handlers. Fields and BusinessLogic must already exist
    ''' on config when this is constructed.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' The constructor keeps no reference to config, but each delegate holds
        ''' config.BusinessLogic, so that object stays reachable as long as the controls do. If any
        ''' line throws, the handlers attached before it stay attached.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
                ' Switching tabs is handled wholly by BusinessLogic.TabChanged; nothing here
                ' chooses what a tab shows.
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Export has exactly one subscriber; no Enter key or other control is routed to
                ' it.
                AddHandler .Fields.ExportToExcelButton.Click, AddressOf .BusinessLogic.ExportToExcelButton_Click

                ' Grid buttons and row double-clicks come in as two separate events, each with its
                ' own handler.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' Handlers are added on every construction and never removed here, so a second
                ' Controller on the same fields would run each handler twice.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' Clear, Collapse and Expand each get their own handler; only FilterButton_Click
                ' is shared, with the Enter keys below.
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Pressing Enter in any filter runs the same handler as the Filter button. A new
                ' filter needs this pair to behave the same way.
                AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
                ' FilterButton_Click is bound to both Button.Click and EnterKeyPressed, so its
                ' parameters must fit both event signatures.
                AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Combo boxes report changes through SelectedValueChanged, not TextChanged, so
                ' only a change of the selected value reaches BusinessLogic.
                AddHandler .Fields.FilterAssetPreCheckInStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetPreCheckInStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterAssetPreCheckInStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Each date picker gets three subscriptions: ValueChanged, Leave and
                ' EnterKeyPressed.
                AddHandler .Fields.AddedFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.AddedFromDateFilterDatePicker_ValueChanged
                ' Date pickers also handle Leave as well as ValueChanged, so a value typed and
                ' then tabbed away from is still processed.
                AddHandler .Fields.AddedFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.AddedFromDateFilterDatePicker_Leave
                ' Enter applies the filter with whatever value the From date picker holds when the
                ' key is pressed.
                AddHandler .Fields.AddedFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The Added To date picker repeats the three-event pattern of the Added From
                ' picker, with its own ValueChanged and Leave handlers.
                AddHandler .Fields.AddedToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.AddedToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.AddedToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.AddedToDateFilterDatePicker_Leave
                AddHandler .Fields.AddedToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The added-by and checked-in-by user combos have separate handlers, so the two
                ' filters never share state here.
                AddHandler .Fields.AddedByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AddedByUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AddedByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The consignment client combo follows the usual pair: value change plus Enter to
                ' filter.
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The tracking code text box is wired like the serial number box: TextChanged for
                ' each edit and Enter to apply.
                AddHandler .Fields.TrackingCodeFilterTextBox.TextChanged, AddressOf .BusinessLogic.TrackingCodeFilterTextBox_TextChanged
                AddHandler .Fields.TrackingCodeFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The return reason combo uses the same pairing as the other combo filters.
                AddHandler .Fields.ReturnReasonIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReturnReasonIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ReturnReasonIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The Checked-In From and To pickers form a second date range, wired exactly like
                ' the Added range.
                AddHandler .Fields.CheckedInFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CheckedInFromDateFilterDatePicker_ValueChanged
                AddHandler .Fields.CheckedInFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.CheckedInFromDateFilterDatePicker_Leave
                AddHandler .Fields.CheckedInFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The Checked-In To picker mirrors the From picker with its own three handlers.
                AddHandler .Fields.CheckedInToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CheckedInToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.CheckedInToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.CheckedInToDateFilterDatePicker_Leave
                AddHandler .Fields.CheckedInToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The Checked-In By combo has its own handler and shares only the Enter key
                ' handler with the other filters.
                AddHandler .Fields.CheckedInByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CheckedInByUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.CheckedInByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' Asset type and asset model get separate handlers; this wiring sets no link
                ' between their values.
                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
                ' The last Enter binding; a filter added after this line must be attached here in
                ' the same way to apply on Enter.
                AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With
        End Sub

    End Class
End Namespace
