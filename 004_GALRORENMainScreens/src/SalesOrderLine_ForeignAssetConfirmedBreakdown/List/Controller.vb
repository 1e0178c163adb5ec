Namespace SalesOrderLine_ForeignAssetConfirmedBreakdown.List

    ''' <summary>
    ''' Attaches every screen event to BusinessLogic when the controller is constructed. Handlers
    ''' are never removed, so only one controller may exist per configuration.
    ''' </summary>
    Public Class Controller

#Region " New "
        ''' <summary>
        ''' Nothing from config is kept on the controller. Each AddressOf binds to the BusinessLogic
        ''' instance that config exposes at this moment, so replacing config.BusinessLogic later
        ''' does not redirect these events, and the controls keep that instance reachable through
        ''' their delegates.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' Fields and BusinessLogic must already exist on config, or these AddHandler calls
            ' fail.
            With config

                ' Export Report Button
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

                ' Grid
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

                ' Filter Panel
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' Clear has its own handler rather than sharing FilterButton_Click, so whether
                ' clearing also re-runs the filter is decided inside ClearFilterButton_Click.
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' Collapse and expand are two separate buttons, each with its own handler, rather
                ' than one toggle routed to a single method.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' OriginatorClientIDFilterComboBox
                AddHandler .Fields.OriginatorClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginatorClientIDFilterComboBox_SelectedValueChanged
                ' Pressing Enter in any filter control runs the same handler as the Filter button.
                AddHandler .Fields.OriginatorClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' ConsignmentClientIDFilterComboBox
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                ' This follows the same pattern as the originator combo box: a value change goes
                ' to a handler specific to this control, and Enter goes to the shared filter
                ' handler.
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' ForeignAssetStatusIDFilterComboBox
                AddHandler .Fields.ForeignAssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ForeignAssetStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ForeignAssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' SalesOrderIDFilterSelector
                AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
                ' The selector's button raises its own Click, handled apart from the selector's
                ' text-change handler, and has no Enter subscription of its own.
                AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
                ' Enter is taken from the selector itself, not from its button.
                AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' AssetTypeIDFilterComboBox
                AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' AssetSerialNoFilterTextBox
                AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
                ' TextChanged fires on each edit of the serial number text, so its handler runs
                ' per change, while only Enter runs the full filter.
                AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' LocationIDFilterComboBox
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                ' A new filter control needs both a value-change and an Enter subscription here to
                ' behave like the controls above.
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            End With
        End Sub

#End Region

    End Class
End Namespace
