Namespace Stocktake.Details
Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields


    ''' <summary>
    ''' Each control property here is an auto-property that starts as Nothing until something
    ''' assigns it, so calling a member on it before then throws a NullReferenceException. The
    ''' Movement_ and StockLocationMovement_ areas each get their own export button, under the same
    ''' prefixes as their filter combo boxes. Nothing in this class links the two buttons, so each
    ''' must be wired on its own.
    ''' </summary>
    Public Property Movement_ExportMovementToExcelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property StockLocationMovement_ExportStockLocationMovementToExcelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Each area (StocktakeItem_, StocktakeAsset_, Movement_, StockLocationMovement_) has its own
    ''' filter combo boxes under its own prefix. A filter needed in several areas must be added once
    ''' per prefix.
    ''' </summary>
    Public Property StocktakeItem_StocktakeStockLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    ''' <summary>
    ''' Each filter combo box is tied to its Label only by the _Label suffix. Nothing in this class
    ''' links the two objects, so renaming one means renaming the other to match.
    ''' </summary>
    Public Property StocktakeItem_StocktakeStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StocktakeItem_StocktakeItemStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property StocktakeItem_StocktakeItemStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The StocktakeAsset_ area repeats both StocktakeItem_ filters, including the
    ''' StocktakeItemStatusID filter. It reuses that status name rather than declaring a separate
    ''' asset status filter.
    ''' </summary>
    Public Property StocktakeAsset_StocktakeStockLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property StocktakeAsset_StocktakeStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StocktakeAsset_StocktakeItemStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property StocktakeAsset_StocktakeItemStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The Movement_ and StockLocationMovement_ areas carry a location filter only. This class
    ''' declares no status filter for either of them.
    ''' </summary>
    Public Property Movement_StocktakeStockLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property Movement_StocktakeStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property StockLocationMovement_StocktakeStockLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property StockLocationMovement_StocktakeStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Positive and negated flags (HasStocktakeAssetAudit and HasNoStocktakeAssetAudit, IsCancelled
    ''' and IsNotCancelled) are separate properties. Nothing here keeps them opposite, so code that
    ''' sets one must set its partner too.
    ''' </summary>
    Public Property HasNoStocktakeAssetAudit As Boolean?
    ''' <summary>
    ''' The Import variants form a further pair, HasStocktakeAssetAuditImport with
    ''' HasNoStocktakeAssetAuditImport. They are just as independent, so each must be set alongside
    ''' its partner.
    ''' </summary>
    Public Property HasNoStocktakeAssetAuditImport As Boolean?
    Public Property HasStocktakeAssetAudit As Boolean?
    Public Property HasStocktakeAssetAuditImport As Boolean?
    Public Property IsCancelled As Boolean?
    ''' <summary>
    ''' IsComplete has no negated partner. In a VB If statement a Boolean? that is Nothing counts as
    ''' False, so "If IsComplete Then" skips the branch both when the flag is False and when it was
    ''' never set. Check IsComplete.HasValue to tell those two cases apart.
    ''' </summary>
    Public Property IsComplete As Boolean?
    ''' <summary>
    ''' IsDispatchPalletAssetWithReSort and IsStockCageAssetWithoutReSort are separate Boolean?
    ''' properties, not a pair kept opposite. Each can be True, False or Nothing regardless of the
    ''' other.
    ''' </summary>
    Public Property IsDispatchPalletAssetWithReSort As Boolean?
    Public Property IsNotCancelled As Boolean?
    Public Property IsStockCageAssetWithoutReSort As Boolean?
    ''' <summary>
    ''' Counts are Integer?, so Nothing (not loaded) stays distinct from a real count of zero.
    ''' </summary>
    Public Property MovementCount As Integer?
    Public Property StockLocationMovementCount As Integer?
    ''' <summary>
    ''' StocktakeFullName is a plain String, so it can hold either Nothing or empty text.
    ''' String.IsNullOrEmpty covers both cases in one test.
    ''' </summary>
    Public Property StocktakeFullName As String
    ''' <summary>
    ''' StocktakeID is Integer?, so Nothing stays distinct from an ID of 0 when no stocktake is
    ''' held.
    ''' </summary>
    Public Property StocktakeID As Integer?
    Public Property StocktakeStockLocationCount As Integer?
    Public Property TotalStocktakeAssetCount As Integer?
    Public Property TotalStocktakeItemCount As Integer?
    ''' <summary>
    ''' TrafficLightID is an ID rather than a count, but it follows the same Integer? rule, so
    ''' Nothing is kept apart from any real ID.
    ''' </summary>
    Public Property TrafficLightID As Integer?
    ''' <summary>
    ''' IsAssetAudit and IsNotAssetAudit are another independent pair. Both must be set together so
    ''' they never disagree.
    ''' </summary>
    Public Property IsAssetAudit As Boolean?
    Public Property IsNotAssetAudit As Boolean?


    ''' <summary>
    ''' Percent boxes take Decimal and count boxes take Integer. Each percent box pairs with a text
    ''' box of the same stem, as AllExpectedPercentTextBox does with AllExpectedTextTextBox and its
    ''' AllExpectedTextTextBox_Label. Keep the stems aligned when renaming.
    ''' </summary>
    Public Property AllExpectedPercentTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    ''' <summary>
    ''' In each percent and text triad, the only Label is declared on the text box; the percent box
    ''' has none of its own.
    ''' </summary>
    Public Property AllExpectedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AllExpectedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' Count boxes such as AllUnexpectedCountTextBox stand alone with their own label and no
    ''' percent or text twin. They follow a two-property pattern rather than the three-property
    ''' percent pattern.
    ''' </summary>
    Public Property AllUnexpectedCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AllUnexpectedCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property ConsignmentClientIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ConsignmentClientIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    ''' <summary>
    ''' ExpectedInDifferentHU (percent and text) and ExpectedInUnexpectedHU (count) have different
    ''' stems. They are not one group, even though they sit next to each other.
    ''' </summary>
    Public Property ExpectedInDifferentHUPercentTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ExpectedInDifferentHUTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ExpectedInDifferentHUTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ExpectedInUnexpectedHUCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ExpectedInUnexpectedHUCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property LocationIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property LocationIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property MissingFromUnexpectedHUCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property MissingFromUnexpectedHUCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property MissingInMissingHUPercentTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property MissingInMissingHUTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property MissingInMissingHUTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' MissingPercentTextBox and MissingTextTextBox form the plain Missing triad, separate from
    ''' MissingInMissingHU above. The shared "Missing" start makes the two stems easy to mix up when
    ''' renaming.
    ''' </summary>
    Public Property MissingPercentTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property MissingTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property MissingTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property PendingInPendingHUPercentTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property PendingInPendingHUTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PendingInPendingHUTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property PendingInUnexpectedHUCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PendingInUnexpectedHUCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property PendingPercentTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property PendingTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PendingTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' Here the label is declared before its box, while in the percent triads the box comes first.
    ''' Declaration order in this class carries no pairing meaning.
    ''' </summary>
    Public Property StocktakeDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The box is typed Date?, so it can hold no date at all.
    ''' </summary>
    Public Property StocktakeDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
    ''' <summary>
    ''' StocktakeRefTextBox and StocktakeStatusNameTextBox are NonMaskedTextBox controls, so they
    ''' take free text with no numeric or date mask.
    ''' </summary>
    Public Property StocktakeRefTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StocktakeRefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property StocktakeStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StocktakeStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' StockTakeTypeIDComboBox capitalises the T, unlike the other Stocktake names. VB identifiers
    ''' are case-insensitive, so the compiler accepts either spelling, but a case-sensitive text
    ''' search for "Stocktake" will miss it.
    ''' </summary>
    Public Property StockTakeTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockTakeTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' The asset audit group repeats the percent, text and label triad three times, with Decimal
    ''' percent boxes only. Unlike the group above, it has no Integer count boxes.
    ''' </summary>
    Public Property FoundInAssetAuditPercentTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property FoundInAssetAuditTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FoundInAssetAuditTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property MissingFromAssetAuditPercentTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property MissingFromAssetAuditTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property MissingFromAssetAuditTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property PendingInAssetAuditPercentTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property PendingInAssetAuditTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PendingInAssetAuditTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox


    '------ Grids ------
    Public Property StocktakeAssetAuditGrid As RalnoRo.WinForms.Controls.Grids.Grid
    ''' <summary>
    ''' Each grid is its own Grid property with nothing linking them.
    ''' StocktakeStockLocation_StockCageGrid carries a StocktakeStockLocation_ prefix, which is not
    ''' one of the four area prefixes used by the filter combo boxes.
    ''' </summary>
    Public Property StocktakeStockLocationGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property StocktakeStockLocation_StockCageGrid As RalnoRo.WinForms.Controls.Grids.Grid
End Class
End Namespace
