' Connects the controls of a movement list screen to handler methods on a business-logic object,
' both supplied through one configuration object. The class keeps no state and has only a
' constructor, so all wiring happens once, when it is built. Toolbar and grid events go to their
' own handlers. Every filter control reports its own edits to a matching handler, and pressing
' Enter in any of the nineteen filter controls runs the same handler as the Filter button. The two
' date pickers also report losing focus.
Namespace Movement.List
	''' <summary>
	''' Holds no reference to the configuration after construction; the controls keep the
	''' business-logic object alive through the delegates registered here.
	''' </summary>
	Public Class Controller

#Region " Event Wire Up "

		''' <summary>
		''' Each AddressOf binds to the BusinessLogic instance present at this moment, so assigning
		''' a different object to config.BusinessLogic later does not re-route these events. No
		''' handler is removed here. Building a second Controller over the same Fields adds every
		''' handler again, and each event would then run its handler twice.
		''' </summary>
		Sub New(config As Configuration)

			' The With block reads config.Fields and config.BusinessLogic for each registration,
			' so both must be set before this constructor runs or the first AddHandler fails on a
			' null reference.
			With config
				' Toolbar Wire Up Events
				AddHandler .Fields.ExportMovementReportButton.Click, AddressOf .BusinessLogic.ExportMovementReportButton_Click

				' Grid Wire Up Events
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				' Double-clicking a row uses a separate handler from the grid's ButtonClick event,
				' so the two gestures can act differently.
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

				' Filter
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				' Clear, Collapse and Expand each have their own handler, kept apart from the
				' Filter handler used below.
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				' Collapse and Expand are two separate buttons rather than one toggle, so the
				' shown and hidden states of the panel are handled in two places.
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				' Filter From Location ID
				AddHandler .Fields.FromLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromLocationIDFilterComboBox_SelectedValueChanged
				' FilterButton_Click also serves EnterKeyPressed events. VB's relaxed delegate
				' conversion allows this as long as the event's arguments can be passed to that
				' method's parameters.
				AddHandler .Fields.FromLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter MovementType ID
				AddHandler .Fields.MovementTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MovementTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.MovementTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


				' Filter Consignment Client ID
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter Composite Owner Client ID
				AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompositeOwnerClientIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


				' Filter DispatchOrder ID
				AddHandler .Fields.DispatchOrderIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchOrderIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.DispatchOrderIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter ChargeableDispatchOrder ID
				AddHandler .Fields.ChargeableDispatchOrderIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ChargeableDispatchOrderIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ChargeableDispatchOrderIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter Asset Type
				AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter Asset Model
				AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter Workflow Type ID
				AddHandler .Fields.WorkflowTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WorkflowTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.WorkflowTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter Service Contract ID
				AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter Model Group ID
				AddHandler .Fields.ModelGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ModelGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter FromStockLocation Name
				AddHandler .Fields.FilterFromStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.FilterFromStockLocationNameFilterTextBox_TextChanged
				' Text filters listen to TextChanged, so their handler runs on every keystroke.
				' Enter then runs the same filter as the button.
				AddHandler .Fields.FilterFromStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter ToStockLocation Name
				AddHandler .Fields.FilterToStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.FilterToStockLocationNameFilterTextBox_TextChanged
				AddHandler .Fields.FilterToStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter Added-From Date Optional
				AddHandler .Fields.AddedFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.AddedFromDateFilterDatePicker_ValueChanged
				' Besides ValueChanged, the date pickers also report Leave, which fires when focus
				' moves away even if the value is unchanged.
				AddHandler .Fields.AddedFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.AddedFromDateFilterDatePicker_Leave
				AddHandler .Fields.AddedFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter Added-To Date Optional
				AddHandler .Fields.AddedToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.AddedToDateFilterDatePicker_ValueChanged
				' The to-date picker mirrors the from-date wiring: value change, focus loss and
				' Enter each go to their own handler.
				AddHandler .Fields.AddedToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.AddedToDateFilterDatePicker_Leave
				AddHandler .Fields.AddedToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter ReturnReason ID
				AddHandler .Fields.ReturnReasonIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReturnReasonIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ReturnReasonIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter Manufacturer ID
				AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter AssetSerialNo
				AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
				AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' Filter AddedByUID
				AddHandler .Fields.AddedByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AddedByUIDFilterComboBox_SelectedValueChanged
				' Last of the nineteen filter controls whose Enter key is routed to
				' FilterButton_Click. A new filter control needs both its change handler and this
				' Enter routing to behave like the others.
				AddHandler .Fields.AddedByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


			End With
		End Sub

#End Region

	End Class

End Namespace
