' Wires the Details screen's buttons, grid events and combo box value changes to BusinessLogic
' handlers when the Controller is constructed. Configuration.Initialise builds it after Fields and
' BusinessLogic, which the constructor reads, and keeps the instance so the handlers are attached
' once.
Namespace SalesOrderLine_ForeignAssetDecisionInProgress.Details
Public Class Controller
	''' <summary>
	''' No handler is removed here, so each stays attached for as long as the controls and the
	''' BusinessLogic instance live.
	''' </summary>
	Sub New(config As Configuration)

		With config
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			' The Main tab's cancel button uses the general CancelButton_Click handler.
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.ViewSalesOrderLine_ForeignAssetDecisionReviewButton.Click, AddressOf .BusinessLogic.VIEWSALESORDERLINE_FOREIGNASSETDECISIONREVIEWBUTTON_Click
			AddHandler .Fields.Main_ApplyAllButton.Click, AddressOf .BusinessLogic.Main_ApplyAllButton_Click
			' Seven grid events are routed, covering cell edits, editor setup, row clicks and
			' double clicks, button clicks, grid changes and leaving the grid.
			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
			AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
			AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
			AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
			AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
			AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
			' Pressing Enter in any of the four filter combo boxes runs FilterButton_Click, the
			' same handler as the filter button, alongside each box's own value-changed handler.
			AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.ForeignAssetActionTextIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ForeignAssetActionTextIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.ForeignAssetActionTextIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.CompositeBadgeLabelClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompositeBadgeLabelClientIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.CompositeBadgeLabelClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			' The three Main-tab combo boxes have only value-changed handlers, with no Enter
			' shortcut.
			AddHandler .Fields.ForeignAssetDecisionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ForeignAssetDecisionIDComboBox_SelectedValueChanged
			AddHandler .Fields.ServiceContractIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDComboBox_SelectedValueChanged
			AddHandler .Fields.SuggestedOwnerClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SuggestedOwnerClientIDComboBox_SelectedValueChanged
		End With

	End Sub
End Class
End Namespace
