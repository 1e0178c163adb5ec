' Connects the details screen's control events to handler methods on BusinessLogic, all inside the
' constructor. It keeps no state of its own, and the subscriptions last as long as the controls.
' The constructor reads config.Fields and config.BusinessLogic, so both must already exist when it
' runs, as Configuration.Initialise ensures.
Option Explicit On
Option Infer Off
Option Strict On


Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs

Namespace DispatchOrder_Processing.Details
    Public Class Controller
        Sub New(config As Configuration)

            With config

                'EVENTS
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                ' Each action button maps one-to-one to its own click handler.
                AddHandler .Fields.AddSalesOrderLine_DispatchOrderProcessingButton.Click, AddressOf .BusinessLogic.ADDSALESORDERLINE_DISPATCHORDERPROCESSINGBUTTON_Click
                AddHandler .Fields.AddStockLocation_DispatchOrderProcessingButton.Click, AddressOf .BusinessLogic.ADDSTOCKLOCATION_DISPATCHORDERPROCESSINGBUTTON_Click

                AddHandler .Fields.EmptyStockCageButton.Click, AddressOf .BusinessLogic.EmptyStockCageButton_Click
                ' Each grid has separate button-click and row double-click handlers, so the two
                ' tabs' grids never share a handler.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.Movement_DispatchOrderProcessedGrid.ButtonClick, AddressOf .BusinessLogic.Movement_DispatchOrderProcessedGrid_ButtonClick
                AddHandler .Fields.Movement_DispatchOrderProcessedGrid.RowDoubleClick, AddressOf .BusinessLogic.Movement_DispatchOrderProcessedGrid_RowDoubleClick

                ' The filter panel's four buttons each have their own handler.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.StockCageStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameFilterTextBox_TextChanged
                ' Pressing Enter in the text box runs the same handler as clicking the Filter
                ' button.
                AddHandler .Fields.StockCageStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' These checkboxes belong to the Movement_DispatchOrderProcessed tab filters.
                ' ShowScreen resets them with events flagged as suppressed.
                AddHandler .Fields.Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.Movement_DispatchOrderProcessed_IsRecentFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.Movement_DispatchOrderProcessed_IsRecentFilterCheckBox_ToggleStateChanged


            End With

        End Sub

    End Class
End Namespace
