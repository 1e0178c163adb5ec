' Wires the list screen's grid and filter panel events to BusinessLogic handlers. Initialise
' builds a Controller only when none exists, and only after Fields and BusinessLogic, so each
' handler is attached once per Configuration.
Namespace SalesOrderLine_ForeignAssetConfirmedDispatch.List

    Public Class Controller

        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.OriginatorClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginatorClientIDFilterComboBox_SelectedValueChanged
                ' Pressing Enter in the originator combo runs the same handler as the Filter
                ' button.
                AddHandler .Fields.OriginatorClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            End With
        End Sub

    End Class
End Namespace
