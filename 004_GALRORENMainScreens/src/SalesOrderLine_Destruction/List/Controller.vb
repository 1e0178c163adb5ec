' Written for SalesOrderLine_Destruction.List from the handlers its BusinessLogic holds, following the
' Controller of the sibling list screen SalesOrderLine_MissingFileRefID.List.
Namespace SalesOrderLine_Destruction.List

    ''' <summary>
    ''' Only wires control events to BusinessLogic handlers and keeps no state.
    ''' </summary>
    Public Class Controller

        Public Sub New(ByVal config As Configuration)

            With config
                ' Fields and BusinessLogic must both exist before this constructor runs.
                AddHandler .Fields.AddSalesOrderLine_DestructionButton.Click, AddressOf .BusinessLogic.ADDSALESORDERLINE_DESTRUCTIONBUTTON_Click

                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                '******************
                ' Filter Panel
                '******************
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.StockCageStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameFilterTextBox_TextChanged
                AddHandler .Fields.StockCageStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            End With

        End Sub

    End Class

End Namespace
