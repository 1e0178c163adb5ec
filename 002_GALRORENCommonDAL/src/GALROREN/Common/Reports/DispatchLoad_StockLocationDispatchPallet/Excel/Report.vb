' Produces a landscape A4 report with one grid listing the dispatch pallets of a single dispatch
' load, including asset and layer counts per pallet. The constructor fetches the rows once and
' throws on failure. GenerateReport sets _report before the grid builder reads its page type and
' appends the grid.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering

Namespace Global.GALROREN.Common.Reports.DispatchLoad_StockLocationDispatchPallet.Excel
	Public Class Report : Implements IReport
		Private _report As RalnoRoReport
		Private ReadOnly _dispatchLoadID As Integer?
		''' <summary>
		''' Holds the single fetch result, which both the report and the grid use on every
		''' GenerateReport call.
		''' </summary>
		Private ReadOnly _stockLocation_DispatchPalletListCacheItem As CacheItem
		ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
		Public Sub New(ByVal documentFileName As String, ByVal DispatchLoadID As Integer?)
			Me.DocumentFileName = documentFileName

			_dispatchLoadID = DispatchLoadID

			' The load ID is the fourth of seven arguments, and every other argument is Nothing.
			_stockLocation_DispatchPalletListCacheItem = APSV.DataLayer.StockLocation_DispatchPalletList.Get(Nothing, Nothing, Nothing, _dispatchLoadID, Nothing, Nothing, Nothing)
			If Not _stockLocation_DispatchPalletListCacheItem.Success Then Throw New CacheItemException(_stockLocation_DispatchPalletListCacheItem)
		End Sub
		Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
			_report = New RalnoRoReport(PageTypes.A4_Landscape, _stockLocation_DispatchPalletListCacheItem.Data)

			' Must run after _report is assigned, since the builder reads _report.PageType.
			StockLocation_DispatchPalletListGrid()

			Return _report
		End Function
		Private Sub StockLocation_DispatchPalletListGrid()
			Dim grid As New GridSection(_report.PageType, _stockLocation_DispatchPalletListCacheItem.Data, AbstractBorderType.All, False, 8)
			With grid
				.AddColumn(StockLocation_DispatchPalletList.Fields.DISPATCHPALLETSTOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Dispatch Pallet Ref", , , 150)
				.AddColumn(StockLocation_DispatchPalletList.Fields.DISPATCHORDERNO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Dispatch" & vbCrLf & "Order No", , , 60, , , "{0:f0}")
				.AddColumn(StockLocation_DispatchPalletList.Fields.LOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Location", , , 150)
				.AddColumn(StockLocation_DispatchPalletList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Stock Location", , , 150)
				.AddColumn(StockLocation_DispatchPalletList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Consignment" & vbCrLf & "Client", , , 150)
				.AddColumn(StockLocation_DispatchPalletList.Fields.DISPATCHTOCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Dispatch To" & vbCrLf & "Client", , , 150)
				.AddColumn(StockLocation_DispatchPalletList.Fields.DISPATCHTOSHORTADDRESS, ColumnType.TextColumn, ColumnSummaryType.None, , "Dispatch Address", , , 150)
				' This is the only summed column: ColumnSummaryType.Sum totals the asset counts
				' across all pallets. "{0:n0}" adds group separators with no decimals, so 1234
				' shows as "1,234" under a culture that groups with commas.
				.AddColumn(StockLocation_DispatchPalletList.Fields.SALESORDERLINE_ISINSTOCKCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of Assets", , , 60, , , "{0:n0}")
				' Layer counts use the same format but are not summed.
				.AddColumn(StockLocation_DispatchPalletList.Fields.LAYERCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "No of Layers", , , 60, , , "{0:n0}")
				.AddColumn(StockLocation_DispatchPalletList.Fields.STOCKLOCATIONSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Status", , , 150)

				' This single grid section makes up the whole report.
				_report.AddSection(CType(grid, IReportSection), SpacerType.Full)
			End With
		End Sub
	End Class
End Namespace
