Namespace DispatchOrder.Details
    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields
        Public Property SalesOrderLine_EditUndoDispatchApprovalImportButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property DispatchOrderStockLocation_StockCage_ExportDispatchOrderStockLocation_StockCageReportButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property StockLocation_DispatchPallet_AddStockLocation_DispatchPalletButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property StockLocation_DispatchPallet_PrintAllLabelsButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property StockLocation_DispatchPallet_ExportDispatchPalletsToExcelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property SalesOrderLine_DispatchApprovedStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SalesOrderLine_DispatchApprovedStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property SalesOrderLine_AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SalesOrderLine_AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property SalesOrderLine_AssetModelIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SalesOrderLine_AssetModelIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label


        Public Property DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property StockLocation_DispatchPallet_LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property StockLocation_DispatchPallet_LocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property ClientID As System.Nullable(Of Integer)
        Public Property DispatchedAssetCount As System.Nullable(Of Integer)
        Public Property DispatchOrderID As System.Nullable(Of Integer)
        Public Property HasActiveDispatchPallet As System.Nullable(Of Boolean)
        Public Property HasDispatchOrderImport As System.Nullable(Of Boolean)
        Public Property HasMovement As System.Nullable(Of Boolean)
        Public Property HasNoDispatchOrderImport As System.Nullable(Of Boolean)
        Public Property HasNoUndoDispatchApprovalImport As System.Nullable(Of Boolean)
        Public Property HasUndoDispatchApprovalImport As System.Nullable(Of Boolean)
        Public Property IsAvailableToProcess As System.Nullable(Of Boolean)
        Public Property IsCancelled As System.Nullable(Of Boolean)
        Public Property IsComplete As System.Nullable(Of Boolean)
        Public Property IsNotAvailableToProcess As System.Nullable(Of Boolean)
        Public Property IsNotComplete As System.Nullable(Of Boolean)
        Public Property IsSingle As System.Nullable(Of Boolean)
        Public Property MaxAssetCount As System.Nullable(Of Integer)
        Public Property PrevIsSpecifiedSerialNo As System.Nullable(Of Boolean)
        Public Property StockLocation_DispatchPalletCount As System.Nullable(Of Integer)
        Public Property SubtitleText As String
        Public Property TotalAssetCount As System.Nullable(Of Integer)
        Public Property TrafficLightID As System.Nullable(Of Integer)
        Public Property SourceFilePath As String
        Public Property FileSubTypeID As System.Nullable(Of Integer)
        Public Property AvailableToProcessTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AvailableToProcessTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ChargeableMovementTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ChargeableMovementTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ClientPORefTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ClientPORefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CompletedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CompletedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ConsignmentClientIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ConsignmentClientIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DispatchOrderNoTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DispatchOrderNoTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property DispatchOrderPriorityIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DispatchOrderPriorityIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DispatchOrderStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DispatchOrderStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property DispatchOrderTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DispatchOrderTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DispatchToClientIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DispatchToClientIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property IsRepatriationCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsRepatriationCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsSpecifiedSerialNoCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsSpecifiedSerialNoCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property LastDispatchedDateTimeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LastDispatchedDateTimeTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of System.Nullable(Of System.DateTime))
        Public Property NotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property NotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property OrderDateTimeDateTimePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OrderDateTimeDateTimePicker As RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker
        Public Property OwnerClientIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OwnerClientIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property PickedPercentTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PickedPercentTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property PickingCompleteDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property PickingCompleteDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of System.Nullable(Of System.DateTime))
        Public Property DispatchToAddressIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DispatchToAddressIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property FileListBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FileListBox As RalnoRo.WinForms.Controls.ListBoxes.ListBox
        Public Property DispatchOrderAssetTypeGrid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property SalesOrderLineGrid As RalnoRo.WinForms.Controls.Grids.Grid
    End Class
End Namespace
