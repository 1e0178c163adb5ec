Namespace SalesOrderLine_ServiceContractInvalid.List
    ''' <summary>
    ''' Wires Fields control events to the BusinessLogic handlers. Written after
    ''' SalesOrderLine_ForeignAssetDecisionReview.List.Controller, with this screen's controls.
    ''' Building this twice attaches every handler twice, so Configuration builds it once.
    ''' </summary>
    Public Class Controller

        Public Sub New(config As Configuration)

            With config

                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

                AddHandler .Fields.CalcSuggestedServiceContractButton.Click, AddressOf .BusinessLogic.CalcSuggestedServiceContractButton_Click

                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub

    End Class
End Namespace
