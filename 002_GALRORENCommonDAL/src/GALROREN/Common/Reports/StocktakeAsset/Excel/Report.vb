' Builds an A4 landscape grid report of stocktake assets, filtered by the stock location, item
' status and stocktake IDs given to the constructor. The constructor fetches the rows at once and
' throws CacheItemException if the fetch reports failure, so a Report instance always holds a
' successful fetch. GenerateReport then wraps the fetched rows in a new RalnoRoReport and calls
' StocktakeAsset_FullListGrid. That method binds fourteen columns to fields of the same rows and
' adds the grid as a section of that report.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Translation

Namespace Global.GALROREN.Common.Reports.StocktakeAsset.Excel
Public Class Report
	Implements RalnoRo.Reporting.Interfaces.IReport

	Private _report As Rendering.RalnoRoReport

	Private ReadOnly _stocktakeStockLocationID As Integer?
	Private ReadOnly _stocktakeItemStatusID As Integer?
	Private ReadOnly _stocktakeID As Integer?

	''' <summary>
	''' Result of the single data fetch made in the constructor. Both the report and its grid
	''' section read its Data, so the rows shown are fixed when the object is built, not when
	''' GenerateReport runs.
	''' </summary>
	Private ReadOnly _stocktakeAsset_FullListCacheItem As CacheItem

	Public Sub New(ByVal StocktakeStockLocationID As Integer?, ByVal StocktakeItemStatusID As Integer?,
								 ByVal StocktakeID As Integer?)
		_stocktakeStockLocationID = StocktakeStockLocationID
		_stocktakeItemStatusID = StocktakeItemStatusID
		_stocktakeID = StocktakeID


		' Arguments are positional: after the two False flags come location ID, stocktake ID, then
		' status ID. The item report's call uses a different order, so place any new argument by
		' position with care.
		_stocktakeAsset_FullListCacheItem = APSV.DataLayer.StocktakeAsset_FullList.Get(False, False, _stocktakeStockLocationID, _stocktakeID, _stocktakeItemStatusID)
		' Failing here keeps a failed fetch from reaching GenerateReport, which reads Data with no
		' further check.
		If _stocktakeAsset_FullListCacheItem.Success = False Then
			Throw New CacheItemException(_stocktakeAsset_FullListCacheItem)
		End If

	End Sub

	''' <summary>
	''' The file name is the same for every instance, whatever filters were passed.
	''' </summary>
	Public ReadOnly Property DocumentFileName As String = "Stocktake Assets Report" Implements Interfaces.IReport.DocumentFileName

	Public Function GenerateReport() As Rendering.RalnoRoReport Implements Interfaces.IReport.GenerateReport
		' Each call builds a new report and replaces _report. This must come before the grid
		' method, which reads _report.PageType and adds its section to _report.
		_report = New Rendering.RalnoRoReport(Constants.PageTypes.A4_Landscape, _stocktakeAsset_FullListCacheItem.Data)

		StocktakeAsset_FullListGrid()

		Return _report
	End Function

	Private Sub StocktakeAsset_FullListGrid()
		Dim organisationGridSection As New Sections.GridSection(_report.PageType, _stocktakeAsset_FullListCacheItem.Data)
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.STOCKTAKESTOCKLOCATIONNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Stocktake Stock Item Ref", , , 150)
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.ASSETSERIALNO, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Serial No", , , 90)
		' ControlChars.NewLine splits the header over two lines, here "Expected" above "Stock Item
		' Ref & Layer".
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.EXPECTEDSTOCKLAYERSTOCKLOCATIONFULLNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Expected" & ControlChars.NewLine & "Stock Item Ref & Layer", , , 150)
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.RESORTSTOCKLAYERSTOCKLOCATIONFULLNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Re-Sorted to" & ControlChars.NewLine & "Stock Item Ref & Layer", , , 150)
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.TEMPSTOCKLOCATIONFULLNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Re-Sorted to Temp" & ControlChars.NewLine & "Stock Cage Ref & Layer", , , 150)
		' MaskedColumn with "{0:f0}" prints the order number in fixed-point form with no decimal
		' places, so 1234 shows as 1234, right-aligned.
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.DISPATCHORDERNO, Constants.ColumnType.MaskedColumn, , Constants.AlignmentH.MiddleRight, "Dispatch" & ControlChars.NewLine & "Order No", , , 60, , , "{0:f0}")
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.ASSETTYPENAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Asset Type", , , 90)
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.ASSETMODELNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Model", , , 150)
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.CONSIGNMENTCLIENTNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Consignment" & ControlChars.NewLine & "Client", , , 150)
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.COMPOSITEOWNERCLIENTNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Owner (or Suggested)", , , 200)
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.SERVICECONTRACTNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Service Contract", , , 150)
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.ADDEDBYUSERINITIALS, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Stocktake By", , , 90)
		' The format gives a two-digit day, an abbreviated month name, a four-digit year and
		' 24-hour hours and minutes, centred in a 140-wide column.
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.ADDEDDATETIME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleCenter, "Stocktake Date/Time", , , 140, , , "{0:dd MMM yyyy HH:mm}")
		organisationGridSection.AddColumn(StocktakeAsset_FullList.Fields.STOCKTAKEITEMSTATUSNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Status", , , 90)
		' The section is added only after all columns are set up.
		_report.AddSection(organisationGridSection)
	End Sub

End Class
End Namespace
