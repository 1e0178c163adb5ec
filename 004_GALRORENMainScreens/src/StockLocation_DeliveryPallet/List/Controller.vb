Imports GALROREN.Common

Namespace StockLocation_DeliveryPallet.List
    ''' <summary>
    ''' Connects control events on the screen to BusinessLogic handlers. No handler is removed here.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Expects config.Fields and config.BusinessLogic to be set already.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' AddressOf reads .BusinessLogic once, here, so every delegate below stays bound to
            ' that one instance even if config.BusinessLogic is replaced later.
            With config
                
                ' Each AddHandler adds another subscription, so building a second Controller on
                ' the same config would make every handler run twice for each event.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick 
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click 
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click 
                ' Collapse and expand are two separate buttons, each with its own handler.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click 
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click 
				' Each filter has a change handler, and pressing Enter in it acts like clicking
				' the Filter button.
				AddHandler .Fields.SalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_TextChanged
				' The sales order selector also has a button with its own Click handler, apart
				' from its TextChanged handler.
				AddHandler .Fields.SalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDFilterSelector_Button_Click
				' FilterButton_Click is shared by Click and EnterKeyPressed, so its signature must
				' fit both events' delegate types.
				AddHandler .Fields.SalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' The three combo box filters react to SelectedValueChanged rather than
				' TextChanged, each with its own handler.
				AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ParentStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ParentStockLocationIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ParentStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.StockLocationStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationStatusIDFilterComboBox_SelectedValueChanged
				' The last filter again routes Enter to FilterButton_Click.
				AddHandler .Fields.StockLocationStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			End With
			
        End Sub
	End Class
End Namespace
