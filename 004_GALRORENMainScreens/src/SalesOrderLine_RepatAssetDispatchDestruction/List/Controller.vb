' Wires the grid and filter panel events of the list screen to handlers on the BusinessLogic
' instance held by the one Configuration. Configuration.Initialise creates Fields and
' BusinessLogic before this class, and the code here needs both.
Namespace SalesOrderLine_RepatAssetDispatchDestruction.List

    Public Class Controller
        Public Sub New(ByVal config As Configuration)

            With config
                'Grid
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                'Filter Panel
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompositeOwnerClientIDFilterComboBox_SelectedValueChanged
                ' Pressing Enter in the owner client combo runs the same handler as clicking
                ' Filter.
                AddHandler .Fields.CompositeOwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With
        End Sub

    End Class

End Namespace
