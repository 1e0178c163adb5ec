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

  Public Property HeaderPanelTitleLabel As Label
  Public Property HeaderPanelSubTitleLabel As Label
  Public Property HeaderPanelUserInfoLabel As Label
  Public Property AppScreenID As Integer?
  Public Property Tabs As TabStrip

  ' Tabs
  Public Property MainTab As Tab
  Public Property AssetTab As Tab
  Public Property Movement_StockCageAssetTab As Tab
  Public Property StockLocationMovement_StockCageTab As Tab

  ' Main Buttons
  Public Property MainSaveButton As Button
  Public Property MainCancelButton As Button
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

  Public Property AddedTextTextBox_Label As Label
  Public Property AddedTextTextBox As NonMaskedTextBox
  Public Property AssetCountTextBox_Label As Label
  Public Property AssetCountTextBox As MaskedNumericTextBox(Of Integer)
  Public Property ClosedTextTextBox_Label As Label
  Public Property ClosedTextTextBox As NonMaskedTextBox
  Public Property CompletedTextTextBox_Label As Label
  Public Property CompletedTextTextBox As NonMaskedTextBox
  Public Property ConsignmentClientNameTextBox_Label As Label
  Public Property ConsignmentClientNameTextBox As NonMaskedTextBox
  Public Property HandlingUnitStockLocationNameTextBox_Label As Label
  Public Property HandlingUnitStockLocationNameTextBox As NonMaskedTextBox


  Public Property IsActiveCheckBox_Label As Label
  Public Property IsActiveCheckBox As CheckBox
  Public Property IsInternalCheckBox_Label As Label
  Public Property IsInternalCheckBox As CheckBox
  Public Property IsStockCageForeignAssetCheckBox_Label As Label
  Public Property IsStockCageForeignAssetCheckBox As CheckBox
  Public Property IsStockCageRepatriationCheckBox_Label As Label
  Public Property IsStockCageRepatriationCheckBox As CheckBox
  Public Property LayerCountTextBox_Label As Label
  Public Property LayerCountTextBox As MaskedNumericTextBox(Of Integer)
  Public Property LocationNameTextBox_Label As Label

#End Region

End Class

End Namespace
