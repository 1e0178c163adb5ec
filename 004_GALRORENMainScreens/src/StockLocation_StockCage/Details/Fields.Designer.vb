Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Interfaces

Namespace StockLocation_StockCage.Details
Partial Public Class Fields
  Implements IFields

#Region " Fields "
  Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "

#End Region

#Region " Constants "

#End Region

#Region " Properties "

  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
  Public Property AppScreenID As Integer? Implements IFields.AppScreenID
  Public Property Tabs As TabStrip Implements IFields.Tabs

  ' Tabs
  Public Property MainTab As Tab Implements IFields.MainTab
  Public Property AssetTab As Tab Implements IFields.AssetTab
  Public Property Movement_StockCageAssetTab As Tab Implements IFields.Movement_StockCageAssetTab
  Public Property StockLocationMovement_StockCageTab As Tab Implements IFields.StockLocationMovement_StockCageTab

  ' Main Buttons
  Public Property MainSaveButton As Button Implements IFields.MainSaveButton
  Public Property MainCancelButton As Button Implements IFields.MainCancelButton
  Public Property PrintLabelButton As Button
  Public Property CloseStockCageButton As Button
  Public Property Main_EditStockLocation_MoveButton As Button
  Public Property Main_StockLocation_CompleteStockCageButton As Button

  ' Asset Buttons
  Public Property Asset_AssetStorage_EndButton As Button
  Public Property Asset_AssetStorage_AddButton As Button
  Public Property Asset_ExportAssetReportToExcelButton As Button

  ' Asset Combos
  Public Property Asset_StockLayerStockLocationIDFilterComboBox As ComboBox
  Public Property Asset_StockLayerStockLocationIDFilterComboBox_Label As Label

  Public Property IsClosed As Boolean?
  Public Property IsComplete As Boolean?
  Public Property IsEmpty As Boolean?
  Public Property IsGasRegulator As Boolean?
  Public Property IsNotClosed As Boolean?
  Public Property LocationID As Integer?
  Public Property PrevIsActive As Boolean?
  Public Property StockCageAssetStatusTrafficLightID As Integer?
  Public Property StockCageStockLocationID As Integer?
  Public Property StockLocationID As Integer?
  Public Property TrafficLightID As Integer?

  ' Textboxes

  Public Property AddedTextTextBox_Label As Label Implements IFields.AddedTextTextBox_Label
  Public Property AddedTextTextBox As NonMaskedTextBox Implements IFields.AddedTextTextBox
  Public Property AssetCountTextBox_Label As Label Implements IFields.AssetCountTextBox_Label
  Public Property AssetCountTextBox As MaskedNumericTextBox(Of Integer) Implements IFields.AssetCountTextBox
  Public Property ClosedTextTextBox_Label As Label Implements IFields.ClosedTextTextBox_Label
  Public Property ClosedTextTextBox As NonMaskedTextBox Implements IFields.ClosedTextTextBox
  Public Property CompletedTextTextBox_Label As Label Implements IFields.CompletedTextTextBox_Label
  Public Property CompletedTextTextBox As NonMaskedTextBox Implements IFields.CompletedTextTextBox
  Public Property ConsignmentClientNameTextBox_Label As Label Implements IFields.ConsignmentClientNameTextBox_Label
  Public Property ConsignmentClientNameTextBox As NonMaskedTextBox Implements IFields.ConsignmentClientNameTextBox
  Public Property HandlingUnitStockLocationNameTextBox_Label As Label Implements IFields.HandlingUnitStockLocationNameTextBox_Label
  Public Property HandlingUnitStockLocationNameTextBox As NonMaskedTextBox Implements IFields.HandlingUnitStockLocationNameTextBox


  Public Property IsActiveCheckBox_Label As Label Implements IFields.IsActiveCheckBox_Label
  Public Property IsActiveCheckBox As CheckBox Implements IFields.IsActiveCheckBox
  Public Property IsInternalCheckBox_Label As Label Implements IFields.IsInternalCheckBox_Label
  Public Property IsInternalCheckBox As CheckBox Implements IFields.IsInternalCheckBox
  Public Property IsStockCageForeignAssetCheckBox_Label As Label Implements IFields.IsStockCageForeignAssetCheckBox_Label
  Public Property IsStockCageForeignAssetCheckBox As CheckBox Implements IFields.IsStockCageForeignAssetCheckBox
  Public Property IsStockCageRepatriationCheckBox_Label As Label Implements IFields.IsStockCageRepatriationCheckBox_Label
  Public Property IsStockCageRepatriationCheckBox As CheckBox Implements IFields.IsStockCageRepatriationCheckBox
  Public Property LayerCountTextBox_Label As Label Implements IFields.LayerCountTextBox_Label
  Public Property LayerCountTextBox As MaskedNumericTextBox(Of Integer) Implements IFields.LayerCountTextBox
  Public Property LocationNameTextBox_Label As Label Implements IFields.LocationNameTextBox_Label

#End Region

End Class

End Namespace
