Namespace SalesOrderLine_ForeignAssetDecisionReview.List
	''' <summary>
	''' Wires Fields control events to handlers on the current BusinessLogic instance. If
	''' BusinessLogic is replaced later, these handlers still point at the old one. Building this
	''' twice attaches every handler twice.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' Runs every binding once per Controller and keeps no reference to config, and no
		''' RemoveHandler appears here. Until these controls are released, they keep the
		''' BusinessLogic object reachable through these delegates.
		''' </summary>
		Public Sub New(config As Configuration)

			' If config.Fields or config.BusinessLogic is Nothing, the first AddHandler throws
			' NullReferenceException. If a later statement throws instead, the bindings above it
			' stay attached.
			With config

				' The grid has two separate entry points: a button inside the grid and a
				' double-click on a row.
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

				' FilterButton_Click is also the target of every EnterKeyPressed binding below.
				' Its parameters must therefore fit both the Click delegate and each
				' EnterKeyPressed delegate, which VB's relaxed delegate conversion allows.
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				' Collapse and expand are two separate buttons with two separate handlers, not one
				' toggle.
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				' Each filter control gets a change handler named after that control. A new filter
				' should follow the same pair pattern: a change event plus, where wanted,
				' EnterKeyPressed to FilterButton_Click.
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
				' Pressing Enter in any combo box, the date picker or the serial number text box
				' runs the same handler as the Filter button. The checkbox has no Enter binding.
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ForeignAssetDecisionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ForeignAssetDecisionIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ForeignAssetDecisionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ForeignAssetDecisionByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ForeignAssetDecisionByUIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ForeignAssetDecisionByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' No control has two handlers on the same event, so the order of these lines does
				' not decide which handler runs first.
				AddHandler .Fields.ForeignAssetDecisionDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ForeignAssetDecisionDateFilterDatePicker_ValueChanged
				' The date picker reacts both to value changes and to losing focus.
				AddHandler .Fields.ForeignAssetDecisionDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ForeignAssetDecisionDateFilterDatePicker_Leave
				AddHandler .Fields.ForeignAssetDecisionDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' The checkbox listens to ToggleStateChanged rather than a Click or Checked event.
				AddHandler .Fields.IsLastForeignAssetDecisionFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsLastForeignAssetDecisionFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetStatusIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' TextChanged fires on each edit of the serial number text, not only when editing
				' ends.
				AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
				AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			End With

		End Sub

	End Class
End Namespace
