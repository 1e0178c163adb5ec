' Wires a list screen's controls to their handlers. The constructor takes a configuration holding
' both the controls (Fields) and the handler object (BusinessLogic), and subscribes one handler to
' each control event. No logic runs here; every response to a click, value change, focus loss or
' Enter key lives in BusinessLogic. Filter controls follow one pattern: a value-change event goes
' to a handler named after that control, and Enter goes to the shared filter-button handler, so
' pressing Enter in a field runs the filter as a click would.
Namespace Asset.List
''' <summary>
''' Holds no state of its own. After the constructor returns, the controls' subscriptions keep the
''' BusinessLogic object reachable, so the Controller instance itself need not be kept.
''' </summary>
Public Class Controller
    ''' <summary>
    ''' Precondition: config, its Fields and its BusinessLogic must all be set, and every control
    ''' used below must exist. Otherwise the first missing one throws NullReferenceException,
    ''' leaving the earlier handlers attached. Construct only once per configuration: no handler is
    ''' ever removed, so a second construction adds every subscription again and each event then
    ''' runs its handler twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        ' The With block evaluates config once, but .Fields and .BusinessLogic are read again on
        ' each statement. Replacing either object on config later does not move subscriptions
        ' already made.
        With config
            ' The toolbar and grid events come first. Each line maps one event to one handler, so
            ' reordering these lines does not change behaviour.
            AddHandler .Fields.ExportAssetsReportButton.Click, AddressOf .BusinessLogic.ExportAssetsReportButton_Click
            ' Grid_ButtonClick and Grid_RowDoubleClick are separate handlers, so a button click
            ' and a double-click on the grid reach different code.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            ' FilterButton_Click is the shared target for this button and for every
            ' EnterKeyPressed below. Its parameter list must stay compatible with both the Click
            ' and EnterKeyPressed events, or all these subscriptions stop compiling.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            ' Collapse and expand are two buttons with two handlers rather than one toggle.
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            ' Each filter field gets a change subscription plus EnterKeyPressed. For example,
            ' typing a serial number fires AssetSerialNoFilterTextBox_TextChanged on each edit,
            ' then FilterButton_Click on Enter.
            AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
            AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Combo boxes subscribe to SelectedValueChanged rather than TextChanged, so their
            ' handlers run when the selected value changes.
            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.InStockStockLocationStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InStockStockLocationStockLocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.InStockStockLocationStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.InStockHandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.InStockHandlingUnitStockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.InStockHandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.InStockStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.InStockStockLocationNameFilterTextBox_TextChanged
            AddHandler .Fields.InStockStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.InStockStockLocationNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.InStockStockLocationNoFilterTextBox_TextChanged
            ' Among the text filters, only this box also has a Leave handler, which runs when
            ' focus moves away, in addition to TextChanged on every edit.
            AddHandler .Fields.InStockStockLocationNoFilterTextBox.Leave, AddressOf .BusinessLogic.InStockStockLocationNoFilterTextBox_Leave
            AddHandler .Fields.InStockStockLocationNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompositeOwnerClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The sales order filter is a selector made of two controls. Its text part raises
            ' TextChanged and EnterKeyPressed, while a separate button has its own Click handler.
            AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
            AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
            AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.WorkflowTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WorkflowTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.WorkflowTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ModelGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ModelGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.BadgeClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BadgeClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.BadgeClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.LabelClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LabelClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LabelClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ManufactureYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufactureYearFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ManufactureYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterAssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetStatusIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterAssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ReturnReasonIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReturnReasonIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ReturnReasonIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterAssetMatchTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterAssetMatchTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterServiceTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterServiceTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterServiceTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.CriticalFailureCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.CriticalFailureCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Each date picker takes three subscriptions: ValueChanged, Leave when focus moves
            ' away, and EnterKeyPressed for filtering. The from and to pickers are wired
            ' identically, each with its own handlers.
            AddHandler .Fields.DeliveryFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_ValueChanged
            AddHandler .Fields.DeliveryFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_Leave
            AddHandler .Fields.DeliveryFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DeliveryToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_ValueChanged
            AddHandler .Fields.DeliveryToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_Leave
            AddHandler .Fields.DeliveryToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The check boxes use ToggleStateChanged and get no EnterKeyPressed subscription, so
            ' Enter pressed while one has focus is not routed to FilterButton_Click here.
            AddHandler .Fields.HasNoManufactureYearFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNoManufactureYearFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsInStorageFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInStorageFilterCheckBox_ToggleStateChanged
            ' IsInStorage and IsNotInStorage have separate handlers, and nothing in this wiring
            ' links the two boxes, so no rule between them is enforced here.
            AddHandler .Fields.IsNotInStorageFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotInStorageFilterCheckBox_ToggleStateChanged
        End With
    End Sub
End Class
End Namespace
