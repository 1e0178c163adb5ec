' Connects the stocktake details screen's controls to their handlers. The constructor takes a
' Configuration, reads the controls from its Fields and binds each control event to a method on
' its BusinessLogic. No logic runs here. After construction, every tab change, button click, grid
' event and combo box selection on the wired controls goes straight to the business logic object.
' The Controller keeps no reference to the configuration, so the wiring lives only in the event
' subscriptions. Construction therefore has to happen after all the listed controls exist.
Namespace Stocktake.Details

    Public Class Controller

        ''' <summary>
        ''' Each AddHandler dereferences a Fields member, so every listed control must be non-null
        ''' when this runs. Otherwise a NullReferenceException is thrown part-way, leaving only the
        ''' earlier events wired. Subscriptions accumulate: building a second Controller on the same
        ''' configuration makes one click on MainSaveButton call MainSaveButton_Click twice.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            ' The With target is evaluated once, and each AddressOf binds to the BusinessLogic
            ' instance present at that moment. Replacing config.BusinessLogic afterwards does not
            ' redirect any of these handlers.
            With config
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                ' Each of the four save buttons (main, stock location, stock cage and dispatch
                ' pallet) has its own save handler, unlike the cancel buttons below.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.StocktakeStockLocationSaveButton.Click, AddressOf .BusinessLogic.StocktakeStockLocationSaveButton_Click
                AddHandler .Fields.StocktakeStockLocation_StockCageSaveButton.Click, AddressOf .BusinessLogic.StocktakeStockLocation_StockCageSaveButton_Click
                AddHandler .Fields.StocktakeStockLocation_DispatchPalletSaveButton.Click, AddressOf .BusinessLogic.StocktakeStockLocation_DispatchPalletSaveButton_Click

                ' All four cancel buttons share CancelButton_Click, so that handler has no
                ' button-specific entry point and can only tell the buttons apart through its
                ' sender argument.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.StocktakeStockLocationCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.StocktakeStockLocation_StockCageCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.StocktakeStockLocation_DispatchPalletCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' Each action button maps one-to-one to a handler. The upper-case handler names
                ' resolve normally because AddressOf matches names case-insensitively.
                AddHandler .Fields.CompleteStocktakeButton.Click, AddressOf .BusinessLogic.CompleteStocktakeButton_Click
                AddHandler .Fields.Stocktake_CancelButton.Click, AddressOf .BusinessLogic.Stocktake_CancelButton_Click
                AddHandler .Fields.StocktakeAssetAudit_EditExcelImport_StocktakeAssetAuditButton.Click, AddressOf .BusinessLogic.STOCKTAKEASSETAUDIT_EDITEXCELIMPORT_STOCKTAKEASSETAUDITBUTTON_Click
                AddHandler .Fields.StocktakeAssetAudit_EditStocktakeAssetAuditButton.Click, AddressOf .BusinessLogic.STOCKTAKEASSETAUDIT_EDITSTOCKTAKEASSETAUDITBUTTON_Click
                AddHandler .Fields.StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton.Click, AddressOf .BusinessLogic.STOCKTAKESTOCKLOCATION_STOCKCAGE_VIEWSTOCKTAKE_STOCKTAKESTOCKLOCATIONBUTTON_Click
                AddHandler .Fields.StocktakeItem_EditStocktakeItemButton.Click, AddressOf .BusinessLogic.STOCKTAKEITEM_EDITSTOCKTAKEITEMBUTTON_Click
                AddHandler .Fields.StocktakeItem_ExportStocktakeItemToExcelButton.Click, AddressOf .BusinessLogic.StocktakeItem_ExportStocktakeItemToExcelButton_Click
                AddHandler .Fields.StocktakeAsset_EditStocktakeAssetButton.Click, AddressOf .BusinessLogic.STOCKTAKEASSET_EDITSTOCKTAKEASSETBUTTON_Click
                AddHandler .Fields.StocktakeAsset_ExportStocktakeAssetToExcelButton.Click, AddressOf .BusinessLogic.StocktakeAsset_ExportStocktakeAssetToExcelButton_Click
                AddHandler .Fields.Movement_ExportMovementToExcelButton.Click, AddressOf .BusinessLogic.Movement_ExportMovementToExcelButton_Click
                AddHandler .Fields.StockLocationMovement_ExportStockLocationMovementToExcelButton.Click, AddressOf .BusinessLogic.StockLocationMovement_ExportStockLocationMovementToExcelButton_Click

                ' The asset audit, item and asset grids forward only ButtonClick and
                ' RowDoubleClick, while the three stock location grids below forward six events
                ' each.
                AddHandler .Fields.StocktakeAssetAuditGrid.ButtonClick, AddressOf .BusinessLogic.StocktakeAssetAuditGrid_ButtonClick
                AddHandler .Fields.StocktakeAssetAuditGrid.RowDoubleClick, AddressOf .BusinessLogic.StocktakeAssetAuditGrid_RowDoubleClick
                ' The stock location, stock cage and dispatch pallet grids each forward the same
                ' six events in the same order: ButtonClick, GridChanged, Leave,
                ' CellEditorInitialised, RowClick and RowDoubleClick. Each event goes to a handler
                ' named after its grid.
                AddHandler .Fields.StocktakeStockLocationGrid.ButtonClick, AddressOf .BusinessLogic.StocktakeStockLocationGrid_ButtonClick
                AddHandler .Fields.StocktakeStockLocationGrid.GridChanged, AddressOf .BusinessLogic.StocktakeStockLocationGrid_GridChanged
                AddHandler .Fields.StocktakeStockLocationGrid.Leave, AddressOf .BusinessLogic.StocktakeStockLocationGrid_Leave
                AddHandler .Fields.StocktakeStockLocationGrid.CellEditorInitialised, AddressOf .BusinessLogic.StocktakeStockLocationGrid_CellEditorInitialised
                AddHandler .Fields.StocktakeStockLocationGrid.RowClick, AddressOf .BusinessLogic.StocktakeStockLocationGrid_RowClick
                AddHandler .Fields.StocktakeStockLocationGrid.RowDoubleClick, AddressOf .BusinessLogic.StocktakeStockLocationGrid_RowDoubleClick
                AddHandler .Fields.StocktakeStockLocation_StockCageGrid.ButtonClick, AddressOf .BusinessLogic.StocktakeStockLocation_StockCageGrid_ButtonClick
                AddHandler .Fields.StocktakeStockLocation_StockCageGrid.GridChanged, AddressOf .BusinessLogic.StocktakeStockLocation_StockCageGrid_GridChanged
                AddHandler .Fields.StocktakeStockLocation_StockCageGrid.Leave, AddressOf .BusinessLogic.StocktakeStockLocation_StockCageGrid_Leave
                AddHandler .Fields.StocktakeStockLocation_StockCageGrid.CellEditorInitialised, AddressOf .BusinessLogic.StocktakeStockLocation_StockCageGrid_CellEditorInitialised
                AddHandler .Fields.StocktakeStockLocation_StockCageGrid.RowClick, AddressOf .BusinessLogic.StocktakeStockLocation_StockCageGrid_RowClick
                AddHandler .Fields.StocktakeStockLocation_StockCageGrid.RowDoubleClick, AddressOf .BusinessLogic.StocktakeStockLocation_StockCageGrid_RowDoubleClick
                AddHandler .Fields.StocktakeStockLocation_DispatchPalletGrid.ButtonClick, AddressOf .BusinessLogic.StocktakeStockLocation_DispatchPalletGrid_ButtonClick
                AddHandler .Fields.StocktakeStockLocation_DispatchPalletGrid.GridChanged, AddressOf .BusinessLogic.StocktakeStockLocation_DispatchPalletGrid_GridChanged
                AddHandler .Fields.StocktakeStockLocation_DispatchPalletGrid.Leave, AddressOf .BusinessLogic.StocktakeStockLocation_DispatchPalletGrid_Leave
                AddHandler .Fields.StocktakeStockLocation_DispatchPalletGrid.CellEditorInitialised, AddressOf .BusinessLogic.StocktakeStockLocation_DispatchPalletGrid_CellEditorInitialised
                AddHandler .Fields.StocktakeStockLocation_DispatchPalletGrid.RowClick, AddressOf .BusinessLogic.StocktakeStockLocation_DispatchPalletGrid_RowClick
                AddHandler .Fields.StocktakeStockLocation_DispatchPalletGrid.RowDoubleClick, AddressOf .BusinessLogic.StocktakeStockLocation_DispatchPalletGrid_RowDoubleClick
                AddHandler .Fields.StocktakeItemGrid.ButtonClick, AddressOf .BusinessLogic.StocktakeItemGrid_ButtonClick
                AddHandler .Fields.StocktakeItemGrid.RowDoubleClick, AddressOf .BusinessLogic.StocktakeItemGrid_RowDoubleClick
                AddHandler .Fields.StocktakeAssetGrid.ButtonClick, AddressOf .BusinessLogic.StocktakeAssetGrid_ButtonClick
                AddHandler .Fields.StocktakeAssetGrid.RowDoubleClick, AddressOf .BusinessLogic.StocktakeAssetGrid_RowDoubleClick

                ' The six filter combo boxes on the item, asset, movement and stock location
                ' movement tabs forward SelectedValueChanged. Because the handlers are attached
                ' here, any later selection change that raises the event reaches the business
                ' logic, including one made by code.
                AddHandler .Fields.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StocktakeItem_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StocktakeItem_StocktakeItemStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StocktakeItem_StocktakeItemStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StocktakeAsset_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StocktakeAsset_StocktakeItemStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StocktakeAsset_StocktakeItemStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.Movement_StocktakeStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Movement_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationMovement_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged

                ' Header combo boxes for consignment client, location and stocktake type each
                ' forward their selection changes to a separate handler.
                AddHandler .Fields.ConsignmentClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
                AddHandler .Fields.StockTakeTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTakeTypeIDComboBox_SelectedValueChanged


            End With
        End Sub

    End Class

End Namespace
