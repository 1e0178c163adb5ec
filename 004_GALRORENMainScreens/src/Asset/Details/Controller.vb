' Connects the asset details screen's controls to their handlers. The constructor takes a
' Configuration, reads its Fields controls and its BusinessLogic object, and subscribes a
' BusinessLogic method to each control event, so every click, tab change, grid action, filter
' choice and field edit runs in BusinessLogic. The controller keeps no reference to the
' configuration and holds no state of its own. Once the constructor returns, its only effect is
' the subscriptions. Fields and BusinessLogic must already be fully built before a Controller is
' created.
Namespace Asset.Details
Public Class Controller
    ''' <summary>
    ''' Building a second Controller over the same configuration subscribes every handler again, so
    ''' each event would then run its handler twice.
    ''' </summary>
    Public Sub New(config As Configuration)
        ' Each control is read from config.Fields once, here. A control swapped into Fields
        ' afterwards is not subscribed. A control or BusinessLogic left as Nothing makes the
        ' constructor throw partway, leaving the earlier subscriptions attached.
        With config
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.AssetStorageSaveButton.Click, AddressOf .BusinessLogic.AssetStorageSaveButton_Click
            ' Both cancel buttons, on the main tab and the asset storage tab, share one handler,
            ' whereas the two save buttons have separate ones.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.AssetStorageCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.EditSalesOrderLine_StockLayerStockLocationIDButton.Click, AddressOf .BusinessLogic.EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON_Click
            AddHandler .Fields.UndoApproveDestructionButton.Click, AddressOf .BusinessLogic.UndoApproveDestructionButton_Click
            AddHandler .Fields.UndoDestroyButton.Click, AddressOf .BusinessLogic.UndoDestroyButton_Click
            AddHandler .Fields.EditSalesOrderLine_AssetSerialNoButton.Click, AddressOf .BusinessLogic.EDITSALESORDERLINE_ASSETSERIALNOBUTTON_Click
            AddHandler .Fields.EditAsset_TypeUpdateButton.Click, AddressOf .BusinessLogic.EDITASSET_TYPEUPDATEBUTTON_Click
            AddHandler .Fields.Main_EditStockLocation_StockCageButton.Click, AddressOf .BusinessLogic.MAIN_EDITSTOCKLOCATION_STOCKCAGEBUTTON_Click
            AddHandler .Fields.Main_EditServiceContractButton.Click, AddressOf .BusinessLogic.MAIN_EDITSERVICECONTRACTBUTTON_Click
            AddHandler .Fields.Main_EditStockLocation_HandlingUnitButton.Click, AddressOf .BusinessLogic.MAIN_EDITSTOCKLOCATION_HANDLINGUNITBUTTON_Click
            AddHandler .Fields.Main_EditStockLocation_DispatchPalletButton.Click, AddressOf .BusinessLogic.MAIN_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON_Click
            AddHandler .Fields.SalesOrderLine_AuditTrail_EditSalesOrderButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_AUDITTRAIL_EDITSALESORDERBUTTON_Click
            AddHandler .Fields.AssetStorage_AssetStorage_AddButton.Click, AddressOf .BusinessLogic.AssetStorage_AssetStorage_AddButton_Click
            AddHandler .Fields.AssetStorage_AssetStorage_EndButton.Click, AddressOf .BusinessLogic.AssetStorage_AssetStorage_EndButton_Click
            ' The sales order line, audit trail and movement grids each route only a button click
            ' and a row double click. The asset storage grid below also reports edits, focus loss,
            ' cell editor setup and single row clicks.
            AddHandler .Fields.SalesOrderLine_ByAssetIDGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderLine_ByAssetIDGrid_ButtonClick
            AddHandler .Fields.SalesOrderLine_ByAssetIDGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderLine_ByAssetIDGrid_RowDoubleClick
            AddHandler .Fields.SalesOrderLine_AuditTrailGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderLine_AuditTrailGrid_ButtonClick
            AddHandler .Fields.SalesOrderLine_AuditTrailGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderLine_AuditTrailGrid_RowDoubleClick
            AddHandler .Fields.MovementGrid.ButtonClick, AddressOf .BusinessLogic.MovementGrid_ButtonClick
            AddHandler .Fields.MovementGrid.RowDoubleClick, AddressOf .BusinessLogic.MovementGrid_RowDoubleClick
            AddHandler .Fields.AssetStorageGrid.ButtonClick, AddressOf .BusinessLogic.AssetStorageGrid_ButtonClick
            AddHandler .Fields.AssetStorageGrid.GridChanged, AddressOf .BusinessLogic.AssetStorageGrid_GridChanged
            AddHandler .Fields.AssetStorageGrid.Leave, AddressOf .BusinessLogic.AssetStorageGrid_Leave
            AddHandler .Fields.AssetStorageGrid.CellEditorInitialised, AddressOf .BusinessLogic.AssetStorageGrid_CellEditorInitialised
            AddHandler .Fields.AssetStorageGrid.RowClick, AddressOf .BusinessLogic.AssetStorageGrid_RowClick
            ' Each of the three filter combo boxes, one per grid, has its own SelectedValueChanged
            ' handler, so changing one filter reaches only that filter's handler.
            AddHandler .Fields.SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.Movement_SalesOrderLineIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Movement_SalesOrderLineIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssetStorage_SalesOrderLineIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetStorage_SalesOrderLineIDFilterComboBox_SelectedValueChanged
            ' The remaining subscriptions cover the editable asset fields: the combo boxes signal
            ' SelectedValueChanged and the two serial number text boxes raise TextChanged.
            AddHandler .Fields.BadgeClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BadgeClientIDComboBox_SelectedValueChanged
            AddHandler .Fields.LabelClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LabelClientIDComboBox_SelectedValueChanged
            AddHandler .Fields.ManufacturerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDComboBox_SelectedValueChanged
            AddHandler .Fields.ManufacturerSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.ManufacturerSerialNoTextBox_TextChanged
            AddHandler .Fields.ManufactureYearComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufactureYearComboBox_SelectedValueChanged
            AddHandler .Fields.ModuleSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.ModuleSerialNoTextBox_TextChanged
            AddHandler .Fields.AssetModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDComboBox_SelectedValueChanged
        End With
    End Sub

End Class
End Namespace
