' Produces a landscape A4 report with one grid listing the sales order lines of a single dispatch
' load, with asset, location, client, model, failure and status columns. The constructor fetches
' the rows once and throws if the fetch fails. GenerateReport wraps those rows in a new
' RalnoRoReport and then calls the grid builder, which reads that report's page type and appends
' one bordered grid section.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering

Namespace Global.GALROREN.Common.Reports.DispatchLoad_Asset.Excel
	Public Class Report : Implements IReport
		''' <summary>
		''' Assigned by GenerateReport and read by the grid builder, so it is Nothing before the
		''' first GenerateReport call.
		''' </summary>
		Private _report As RalnoRoReport
		Private ReadOnly _dispatchLoadID As Integer?
		Private ReadOnly _salesOrderLine_ByDispatchLoadIDCacheItem As CacheItem
		ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
		Public Sub New(ByVal documentFileName As String, ByVal DispatchLoadID As Integer?)
			Me.DocumentFileName = documentFileName

			_dispatchLoadID = DispatchLoadID

			' Only the load ID goes to the query, and the other arguments are Nothing. Because the
			' fetch happens here, every GenerateReport call reuses the same rows.
			_salesOrderLine_ByDispatchLoadIDCacheItem = APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.Get(Nothing, Nothing, _dispatchLoadID, Nothing)
			' Construction fails here, so GenerateReport never runs on data from an unsuccessful
			' fetch.
			If Not _salesOrderLine_ByDispatchLoadIDCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_ByDispatchLoadIDCacheItem)
		End Sub
		Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
			' Each call builds a fresh report and replaces the previous one held in _report.
			_report = New RalnoRoReport(PageTypes.A4_Landscape, _salesOrderLine_ByDispatchLoadIDCacheItem.Data)

			' Must follow the assignment above, since the grid builder reads _report for its page
			' type and adds its section to it.
			SalesOrderLine_ByDispatchLoadIDGrid()

			Return _report
		End Function
		Private Sub SalesOrderLine_ByDispatchLoadIDGrid()
			Dim grid As New GridSection(_report.PageType, _salesOrderLine_ByDispatchLoadIDCacheItem.Data, AbstractBorderType.All, False, 8)
			With grid
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.ASSETSERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, , "Serial No", , , 90)
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.LOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Location", , , 150)
				' A header containing vbCrLf, as here and in several columns below, puts a line
				' break inside the header text.
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Stock" & vbCrLf & "Location", , , 150)
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.DISPATCHLAYERSTOCKLOCATIONFULLNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Dispatch Pallet" & vbCrLf & "Ref & Layer", , , 150)
				' "{0:f0}" prints the order number with no decimals and no group separator, so
				' 1042 shows as "1042".
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.DISPATCHORDERNO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Dispatch" & vbCrLf & "Order No", , , 60, , , "{0:f0}")
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.DISPATCHTOCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Dispatch To Client", , , 150)
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Consignment Client", , , 150)
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.OWNERCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Owner", , , 150)
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.ASSETTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Asset Type", , , 90)
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.ASSETMODELNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Model", , , 150)
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.MODELGROUPNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Model Group", , , 150)
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.RETURNREASONNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Return" & vbCrLf & "Reason", , , 160)
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.CRITICALFAILURECATEGORYNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Failure Category", , , 150)
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.ASSETSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Asset" & vbCrLf & "Status", , , 150)
				.AddColumn(SalesOrderLine_ByDispatchLoadID.Fields.DISPATCHAPPROVEDSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, , "Dispatch" & vbCrLf & "Status", , , 150)

				' The grid is the only section this report receives.
				_report.AddSection(CType(grid, IReportSection), SpacerType.Full)
			End With
		End Sub
	End Class
End Namespace
