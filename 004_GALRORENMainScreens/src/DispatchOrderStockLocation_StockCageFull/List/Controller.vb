Namespace DispatchOrderStockLocation_StockCageFull.List

''' <summary>
''' Connects Fields events to BusinessLogic handlers. Each new Controller adds another set of
''' handlers, so there must be only one per configuration.
''' </summary>
Public Class Controller

#Region "Constructor"

    ''' <summary>
    ''' The constructor only subscribes handlers; it keeps no reference to config, so the
    ''' subscriptions are its only lasting effect.
    ''' </summary>
    Public Sub New(config As Configuration)

        ' AddressOf binds to the BusinessLogic instance that config holds at this moment, so
        ' assigning a different BusinessLogic to config afterwards does not redirect these events.
        With config

            AddHandler .Fields.ExportToExcelButton.Click, AddressOf config.BusinessLogic.ExportToExcelButton_Click

            ' The grid raises two separate events, a button click inside the grid and a double
            ' click on a child row, and each goes to its own handler.
            AddHandler .Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.ChildRowDoubleClick, AddressOf config.BusinessLogic.Grid_ChildRowDoubleClick

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
            ' Collapse and Expand are two separate buttons with their own handlers rather than one
            ' toggle.
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click

            ' Each of the three combo boxes gets its own SelectedValueChanged handler, but Enter
            ' on all five filter controls shares FilterButton_Click, so the filtering itself is
            ' reached through one method.
            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in any filter control acts like the Filter button.
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

            AddHandler .Fields.DispatchOrderPriorityIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.DispatchOrderPriorityIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.DispatchOrderPriorityIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

            AddHandler .Fields.StockLocationStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.StockLocationStockLocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.StockLocationStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

            ' Text filters react to TextChanged, so the handler runs on every keystroke. Combo
            ' boxes react to SelectedValueChanged.
            AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.TextChanged, AddressOf config.BusinessLogic.HandlingUnitStockLocationNameFilterTextBox_TextChanged
            ' FilterButton_Click serves both Click and EnterKeyPressed, so its parameters must be
            ' compatible with both events' delegate signatures.
            AddHandler .Fields.HandlingUnitStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

            AddHandler .Fields.StockCageStockLocationNameFilterTextBox.TextChanged, AddressOf config.BusinessLogic.StockCageStockLocationNameFilterTextBox_TextChanged
            ' Adding another filter control needs both a change handler and an Enter subscription
            ' here to behave like the others.
            AddHandler .Fields.StockCageStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

        End With

    End Sub

#End Region

End Class

End Namespace
