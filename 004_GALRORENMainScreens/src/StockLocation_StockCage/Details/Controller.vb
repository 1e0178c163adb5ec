' Connects the details screen's controls to their handlers: each event of a control in
' config.Fields is subscribed to a matching method on config.BusinessLogic, so all behaviour lives
' in that logic object and the controller keeps no state of its own. Creating a Controller a
' second time for the same configuration attaches every handler again, and each event would then
' run its handler twice.
Option Explicit On
Option Infer Off
Option Strict On

Namespace StockLocation_StockCage.Details
Public Class Controller
    Public Sub New(config As Configuration)
        ' Each AddressOf binds to the BusinessLogic instance present when its line runs, so
        ' replacing BusinessLogic later does not redirect these events. A Nothing config fails at
        ' the first member access.
        With config
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.PrintLabelButton.Click, AddressOf .BusinessLogic.PrintLabelButton_Click
            AddHandler .Fields.CloseStockCageButton.Click, AddressOf .BusinessLogic.CloseStockCageButton_Click
            AddHandler .Fields.Main_EditStockLocation_MoveButton.Click, AddressOf .BusinessLogic.MAIN_EDITSTOCKLOCATION_MOVEBUTTON_Click
            AddHandler .Fields.Main_StockLocation_CompleteStockCageButton.Click, AddressOf .BusinessLogic.Main_StockLocation_CompleteStockCageButton_Click
            AddHandler .Fields.Asset_AssetStorage_EndButton.Click, AddressOf .BusinessLogic.Asset_AssetStorage_EndButton_Click
            AddHandler .Fields.Asset_AssetStorage_AddButton.Click, AddressOf .BusinessLogic.Asset_AssetStorage_AddButton_Click
            AddHandler .Fields.Asset_ExportAssetReportToExcelButton.Click, AddressOf .BusinessLogic.Asset_ExportAssetReportToExcelButton_Click
            ' Each grid routes its button clicks and its row double-clicks to two separate
            ' handlers.
            AddHandler .Fields.StockLocation_StockLayerGrid.ButtonClick, AddressOf .BusinessLogic.StockLocation_StockLayerGrid_ButtonClick
            AddHandler .Fields.StockLocation_StockLayerGrid.RowDoubleClick, AddressOf .BusinessLogic.StockLocation_StockLayerGrid_RowDoubleClick
            AddHandler .Fields.Asset_StockCageGrid.ButtonClick, AddressOf .BusinessLogic.Asset_StockCageGrid_ButtonClick
            AddHandler .Fields.Asset_StockCageGrid.RowDoubleClick, AddressOf .BusinessLogic.Asset_StockCageGrid_RowDoubleClick
            AddHandler .Fields.Movement_StockCageAssetGrid.ButtonClick, AddressOf .BusinessLogic.Movement_StockCageAssetGrid_ButtonClick
            AddHandler .Fields.Movement_StockCageAssetGrid.RowDoubleClick, AddressOf .BusinessLogic.Movement_StockCageAssetGrid_RowDoubleClick
            AddHandler .Fields.StockLocationMovementGrid.ButtonClick, AddressOf .BusinessLogic.StockLocationMovementGrid_ButtonClick
            AddHandler .Fields.StockLocationMovementGrid.RowDoubleClick, AddressOf .BusinessLogic.StockLocationMovementGrid_RowDoubleClick
            AddHandler .Fields.Asset_StockLayerStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Asset_StockLayerStockLocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
            ' TextChanged is raised on every change to the text, so this handler runs once per
            ' keystroke rather than once per finished edit.
            AddHandler .Fields.LayerCountTextBox.TextChanged, AddressOf .BusinessLogic.LayerCountTextBox_TextChanged
        End With
    End Sub
End Class
End Namespace
