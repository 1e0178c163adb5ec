' Connects the grid, filter panel button and serial number box events to the business logic
' handlers, once, when Configuration creates this controller.
Namespace SalesOrderLine_AssetSerialNo.List
    Public Class Controller

        Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
                ' Enter in the serial number box runs the same handler as the Filter button, with
                ' no permission check of its own.
                AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            End With
        End Sub

    End Class
End Namespace
