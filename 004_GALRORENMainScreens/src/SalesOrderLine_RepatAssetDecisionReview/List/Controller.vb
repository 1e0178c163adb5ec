' Connects the screen's control events to BusinessLogic handlers when it is built, and keeps no
' state of its own. It reads both Fields and BusinessLogic from the Configuration it is given, so
' Initialise creates it only after those two exist. Change events from each filter control go to
' that field's own handler. EnterKeyPressed on every combo box, on the date picker and on the
' serial number text box goes to FilterButton_Click, so pressing Enter in a filter works like
' pressing the Filter button.
Namespace SalesOrderLine_RepatAssetDecisionReview.List
  Public Class Controller

    Public Sub New(ByVal config As Configuration)

      With config

#Region "Ribbon"

        ' The export button is the only handler in the ribbon region.
        AddHandler .Fields.ExportRepatAssedDecisionReviewButton.Click, AddressOf .BusinessLogic.ExportRepatAssedDecisionReviewButton_Click

#End Region

#Region "Grid"

        ' Button clicks and row double-clicks on the grid go to separate handlers.
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

#End Region

#Region "Filter Panel"

        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.OwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OwnerClientIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.OwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.CompositeRepatAssetDecisionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompositeRepatAssetDecisionIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.CompositeRepatAssetDecisionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.CompositeRepatAssetDecisionByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompositeRepatAssetDecisionByUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.CompositeRepatAssetDecisionByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.CompositeRepatAssetDecisionDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CompositeRepatAssetDecisionDateFilterDatePicker_ValueChanged
        ' Besides ValueChanged, the date picker also reports Leave, so BusinessLogic can act when
        ' focus leaves the field.
        AddHandler .Fields.CompositeRepatAssetDecisionDateFilterDatePicker.Leave, AddressOf .BusinessLogic.CompositeRepatAssetDecisionDateFilterDatePicker_Leave
        AddHandler .Fields.CompositeRepatAssetDecisionDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        ' This checkbox has no EnterKeyPressed binding, unlike the other filter fields.
        AddHandler .Fields.IsCompositeLastRepatAssetDecisionFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCompositeLastRepatAssetDecisionFilterCheckBox_ToggleStateChanged

        AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.AssetStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetStatusIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


        ' The serial number filter reacts to every TextChanged, not to a selected value.
        AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
        AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

#End Region


      End With

    End Sub

  End Class

End Namespace
