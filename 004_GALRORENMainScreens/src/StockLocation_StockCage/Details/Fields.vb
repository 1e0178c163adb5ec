' Collects the controls of a stock location and stock cage details view into one object as
' auto-implemented properties, so other code can reach each control by name through a single
' Fields instance. Most name text boxes are paired with a label property named after the box plus
' the suffix _Label, and four grids sit at the end. The class holds no logic, and every property
' stays Nothing until something assigns it, so callers must set them before use.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Containers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Grids

Namespace StockLocation_StockCage.Details
  Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    ''' <summary>
    ''' Unlike the other text boxes, this one has no matching _Label property, so code that pairs
    ''' boxes with labels by name finds nothing for it.
    ''' </summary>
    Public Property LocationNameTextBox As NonMaskedTextBox
    Public Property StockCageAssetModelNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockCageAssetModelNameTextBox As NonMaskedTextBox
    Public Property StockCageAssetStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockCageAssetStatusNameTextBox As NonMaskedTextBox
    Public Property StockCageAssetTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockCageAssetTypeNameTextBox As NonMaskedTextBox
    Public Property StockCageFailureCategoryNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockCageFailureCategoryNameTextBox As NonMaskedTextBox
    Public Property StockCageModelGroupNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockCageModelGroupNameTextBox As NonMaskedTextBox
    Public Property StockCageOwnerClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockCageOwnerClientNameTextBox As NonMaskedTextBox
    Public Property StockCageReturnReasonNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockCageReturnReasonNameTextBox As NonMaskedTextBox
    Public Property StockCageServiceContractNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockCageServiceContractNameTextBox As NonMaskedTextBox
    Public Property StockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockLocationNameTextBox As NonMaskedTextBox
    Public Property StockLocationStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockLocationStatusNameTextBox As NonMaskedTextBox
    Public Property StockLocationStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockLocationStockLocationNameTextBox As NonMaskedTextBox
    ''' <summary>
    ''' The grids are typed as the general Grid control, so nothing here fixes their columns or the
    ''' rows they show.
    ''' </summary>
    Public Property StockLocation_StockLayerGrid As Grid
    Public Property Asset_StockCageGrid As Grid
    Public Property Movement_StockCageAssetGrid As Grid
    Public Property StockLocationMovementGrid As Grid
  End Class
End Namespace
