' Builds a single-grid A4 landscape report of rows that failed an import, each with its row
' number, serial number and error message. The constructor loads the list from the data layer with
' no filters and throws if the load fails. GenerateReport wraps the loaded data in a new report
' and adds one grid over that same data.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Elements
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.Reporting.Constants
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Reports.DestructionApproval_InvalidImport.Excel

	Public Class Report
		Implements IReport

		Private _report As RalnoRoReport

		Private ReadOnly _destructionApproval_InvalidImportCacheItem As CacheItem
		Public ReadOnly Property DocumentFileName As String = "Invalid Rows Report" Implements IReport.DocumentFileName

		Public Sub New()

			_destructionApproval_InvalidImportCacheItem = APSV.DataLayer.DestructionApproval_InvalidImport.Get()

			' Failing here rather than in GenerateReport means a report is never built over data
			' that did not load.
			If Not _destructionApproval_InvalidImportCacheItem.Success Then Throw New CacheItemException(_destructionApproval_InvalidImportCacheItem)

		End Sub

		Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

			_report = New RalnoRoReport(PageTypes.A4_Landscape, _destructionApproval_InvalidImportCacheItem.Data)
			' Runs after _report is assigned because the grid method reads the report's page type
			' and adds its section to it.
			DestructionApproval_InvalidImportGrid()
			Return _report

		End Function

		'	destructionapproval_in
		Private Sub DestructionApproval_InvalidImportGrid()
			Dim _destructionApproval_InvalidImportGrid As New GridSection(_report.PageType, _destructionApproval_InvalidImportCacheItem.Data, AbstractBorderType.All, False, fontSize:=8)
			' The f0 pattern prints the row number with no decimal places, so a value of 12.0
			' shows as 12. The vbCrLf splits the header over two lines.
			_destructionApproval_InvalidImportGrid.AddColumn(DAL.Silos.DestructionApproval_InvalidImport.Fields.ROWNO, ColumnType.MaskedColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleRight, caption:="Excel" & vbCrLf & "Row No", format:="{0:f0}", width:=60) ' rowno
			_destructionApproval_InvalidImportGrid.AddColumn(DAL.Silos.DestructionApproval_InvalidImport.Fields.ASSETSERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Serial No", width:=120) ' serialno
			' At 450 of the 630 total width, this column gets most of the grid's room.
			_destructionApproval_InvalidImportGrid.AddColumn(DAL.Silos.DestructionApproval_InvalidImport.Fields.ERRORMESSAGE, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Error Message", width:=450) ' errormessage

			_report.AddSection(_destructionApproval_InvalidImportGrid)
		End Sub

	End Class

End Namespace
