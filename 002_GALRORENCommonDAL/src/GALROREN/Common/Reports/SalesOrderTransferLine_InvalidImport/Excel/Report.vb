' Builds an A4 landscape grid report titled "Invalid Assets Report" for one sales order. Each row
' gives the spreadsheet row number, serial number, asset type, service contract and error message
' of an imported transfer line. The constructor fetches the rows through
' APSV.DataLayer.SalesOrderTransferLine_InvalidImport.Get and throws CacheItemException if the
' fetch fails. GenerateReport then wraps the data in a report and adds the grid built by
' SalesOrderTransferLine_InvalidImportGrid.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Structures

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Reports.SalesOrderTransferLine_InvalidImport.Excel
Public Class Report : Implements IReport

	''' <summary>
	''' Holds Nothing until GenerateReport assigns it, and the grid builder depends on that
	''' assignment.
	''' </summary>
	Private _report As RalnoRoReport
	Private ReadOnly _salesOrderID As Integer?
	Private ReadOnly _salesOrderTransferLine_InvalidImportCacheItem As CacheItem
	Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
	Public Sub New(
		ByVal SalesOrderID As Integer?)

		Me.DocumentFileName = "Invalid Assets Report"

		Me._salesOrderID = SalesOrderID

		' The sales order ID is the only filter and may be Nothing.
		Me._salesOrderTransferLine_InvalidImportCacheItem = APSV.DataLayer.SalesOrderTransferLine_InvalidImport.Get(Me._salesOrderID)

		' A failed fetch aborts construction, so no report is ever built from a failed cache item.
		If Not Me._salesOrderTransferLine_InvalidImportCacheItem.Success Then
			Throw New Structures.CacheItemException(Me._salesOrderTransferLine_InvalidImportCacheItem)
		End If
	End Sub

	Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
		Me._report = New RalnoRoReport(PageTypes.A4_Landscape, Me._salesOrderTransferLine_InvalidImportCacheItem.Data)

		' This call must follow the assignment above, because the grid reads the report's PageType
		' and adds itself to the report.
		SalesOrderTransferLine_InvalidImportGrid()

		Return Me._report
	End Function
	Private Sub SalesOrderTransferLine_InvalidImportGrid()

		Dim grid As New GridSection(Me._report.PageType, Me._salesOrderTransferLine_InvalidImportCacheItem.Data)

		' "{0:f0}" shows the row number with no decimals, for example 17 as "17".
		grid.AddColumn(DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.ROWNO, ColumnType.MaskedColumn, ColumnSummaryType.none, AlignmentH.MiddleRight, "Excel" & vbCrLf & "Row No", width:=60, format:="{0:f0}")
		grid.AddColumn(DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.ASSETSERIALNO, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Serial No", width:=90)
		grid.AddColumn(DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.ASSETTYPENAME, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Asset Type", width:=90)
		grid.AddColumn(DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.SERVICECONTRACTNAME, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Service Contract", width:=150)
		' This column is the widest at 300 because it holds the error text.
		grid.AddColumn(DAL.Silos.SalesOrderTransferLine_InvalidImport.Fields.ERRORMESSAGE, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Error Message", width:=300)

		Me._report.AddSection(grid, SpacerType.Full)
	End Sub

End Class
End Namespace
