' Subscribes BusinessLogic handlers to the screen's control events, once, in the constructor.
' Configuration builds Fields and BusinessLogic before this class, which reads both, and creates
' only one Controller, so no handler is attached twice.
Namespace SalesOrderLine_Quarantine.List

    Public Class Controller

        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.CalcSuggestedServiceContractButton.Click, AddressOf .BusinessLogic.CalcSuggestedServiceContractButton_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' The filter panel's four buttons each run their own BusinessLogic handler; the
                ' Filter handler is also reused below for the combo's Enter key.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                ' Enter in the client combo runs the same code as the Filter button.
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            End With
        End Sub

    End Class
End Namespace
