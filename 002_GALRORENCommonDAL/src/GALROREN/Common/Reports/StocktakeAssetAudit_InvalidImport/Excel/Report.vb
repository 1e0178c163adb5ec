' Builds an A4 landscape grid report of the rows rejected in a stocktake asset audit import for
' one stocktake. The constructor fetches those rows and throws CacheItemException if the fetch
' reports failure. GenerateReport then wraps the same rows in a new report and adds a three-column
' grid of row number, serial number and error message.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Translation

Namespace Global.GALROREN.Common.Reports.StocktakeAssetAudit_InvalidImport.Excel
Public Class Report
	Implements RalnoRo.Reporting.Interfaces.IReport

	Private _report As Rendering.RalnoRoReport

	Private ReadOnly _stocktakeID As Integer?

	''' <summary>
	''' Holds the rejected rows fetched once in the constructor, which both the report and the grid
	''' read.
	''' </summary>
	Private ReadOnly _stocktakeAssetAudit_InvalidImportCacheItem As CacheItem

	Public Sub New(ByVal StocktakeID As Integer?)
		_stocktakeID = StocktakeID

		_stocktakeAssetAudit_InvalidImportCacheItem = APSV.DataLayer.StocktakeAssetAudit_InvalidImport.Get(_stocktakeID)
		If _stocktakeAssetAudit_InvalidImportCacheItem.Success = False Then
			Throw New CacheItemException(_stocktakeAssetAudit_InvalidImportCacheItem)
		End If

	End Sub

	Public ReadOnly Property DocumentFileName As String = "Invalid Rows Report" Implements Interfaces.IReport.DocumentFileName

	Public Function GenerateReport() As Rendering.RalnoRoReport Implements Interfaces.IReport.GenerateReport
		' A new report replaces _report on each call. The grid method must run after this line
		' because it reads _report.PageType.
		_report = New Rendering.RalnoRoReport(Constants.PageTypes.A4_Landscape, _stocktakeAssetAudit_InvalidImportCacheItem.Data)

		StocktakeAssetAudit_InvalidImportGrid()

		Return _report
	End Function

	Private Sub StocktakeAssetAudit_InvalidImportGrid()
		Dim organisationGridSection As New Sections.GridSection(_report.PageType, _stocktakeAssetAudit_InvalidImportCacheItem.Data)
		' "{0:f0}" shows the row number with no decimal places, so row 12 prints as 12. The
		' NewLine puts "Row No" under "Excel" in the header.
		organisationGridSection.AddColumn(DAL.Silos.StocktakeAssetAudit_InvalidImport.Fields.ROWNO, Constants.ColumnType.MaskedColumn, , Constants.AlignmentH.MiddleRight, "Excel" & ControlChars.NewLine & "Row No", , , 60, , , "{0:f0}")
		organisationGridSection.AddColumn(DAL.Silos.StocktakeAssetAudit_InvalidImport.Fields.ASSETSERIALNO, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Serial No", , , 200)
		' At 450, the error message column is wider than the other two columns combined.
		organisationGridSection.AddColumn(DAL.Silos.StocktakeAssetAudit_InvalidImport.Fields.ERRORMESSAGE, Constants.ColumnType.TextColumn, , Constants.AlignmentH.MiddleLeft, "Error Message", , , 450)
		_report.AddSection(organisationGridSection)
	End Sub

End Class
End Namespace
