' Builds an A4 landscape grid report of stocktake items, filtered by the stock location, item
' status and stocktake IDs given to the constructor. The data is fetched once in the constructor,
' which throws CacheItemException if the fetch reports failure. GenerateReport then creates a
' RalnoRoReport over those rows. StocktakeItem_FullListGrid adds eight columns bound to the same
' rows as a single grid section.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Translation

Namespace Global.GALROREN.Common.Reports.StocktakeItem.Excel
Public Class Report
	Implements RalnoRo.Reporting.Interfaces.IReport

	Private _report As Rendering.RalnoRoReport

	Private ReadOnly _stocktakeStockLocationID As Integer?
	Private ReadOnly _stocktakeItemStatusID As Integer?
	Private ReadOnly _stocktakeID As Integer?

	''' <summary>
	''' Fetch result shared by the report and its grid section, so both show the same rows, fixed at
	''' construction.
	''' </summary>
	Private ReadOnly _stocktakeItem_FullListCacheItem As CacheItem

	Public Sub New(ByVal StocktakeStockLocationID As Integer?, ByVal StocktakeItemStatusID As Integer?,
								 ByVal StocktakeID As Integer?)
		_stocktakeStockLocationID = StocktakeStockLocationID
		_stocktakeItemStatusID = StocktakeItemStatusID
		_stocktakeID = StocktakeID


		' The fourth argument is left empty, so that parameter takes its default, and the
		' stocktake ID goes last, after the status ID. The asset report passes the stocktake ID
		' fourth, so the two calls cannot be copied one onto the other.
		_stocktakeItem_FullListCacheItem = APSV.DataLayer.StocktakeItem_FullList.Get(False, False, _stocktakeStockLocationID, , _stocktakeItemStatusID, _stocktakeID)
		' Throwing here means GenerateReport only ever runs against a successful fetch.
		If _stocktakeItem_FullListCacheItem.Success = False Then
			Throw New CacheItemException(_stocktakeItem_FullListCacheItem)
		End If

	End Sub

	Public ReadOnly Property DocumentFileName As String = "Stocktake Items Report" Implements Interfaces.IReport.DocumentFileName

	Public Function GenerateReport() As Rendering.RalnoRoReport Implements Interfaces.IReport.GenerateReport
		' Each call replaces _report with a new one, which must exist before the grid method reads
		' its PageType.
		_report = New Rendering.RalnoRoReport(Constants.PageTypes.A4_Landscape, _stocktakeItem_FullListCacheItem.Data)

		StocktakeItem_FullListGrid()

		Return _report
	End Function

	Private Sub StocktakeItem_FullListGrid()
		Dim organisationGridSection As New Sections.GridSection(_report.PageType, _stocktakeItem_FullListCacheItem.Data)
		organisationGridSection.AddColumn(StocktakeItem_FullList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Warehouse Stock Location", , , 150)
		organisationGridSection.AddColumn(StocktakeItem_FullList.Fields.PARENTHANDLINGUNITSTOCKLOCATIONNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Parent Handling Unit", , , 150)
		organisationGridSection.AddColumn(StocktakeItem_FullList.Fields.STOCKLOCATIONNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Stock Item", , , 150)
		organisationGridSection.AddColumn(StocktakeItem_FullList.Fields.EXPECTEDSTOCKLOCATIONSTOCKLOCATIONFULLNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Expected Stock Location", , , 150)
		organisationGridSection.AddColumn(StocktakeItem_FullList.Fields.STOCKLOCATIONTYPENAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Stock Location Type", , , 90)
		organisationGridSection.AddColumn(StocktakeItem_FullList.Fields.ADDEDBYUSERINITIALS, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Stocktake By", , , 90)
		' Shown as a two-digit day, an abbreviated month name, a four-digit year and 24-hour time,
		' centred.
		organisationGridSection.AddColumn(StocktakeItem_FullList.Fields.ADDEDDATETIME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleCenter, "Stocktake Date/Time", , , 140, , , "{0:dd MMM yyyy HH:mm}")
		organisationGridSection.AddColumn(StocktakeItem_FullList.Fields.STOCKTAKEITEMSTATUSNAME, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Status", , , 90)
		' Attaches the grid once every column is defined.
		_report.AddSection(organisationGridSection)
	End Sub

End Class
End Namespace
