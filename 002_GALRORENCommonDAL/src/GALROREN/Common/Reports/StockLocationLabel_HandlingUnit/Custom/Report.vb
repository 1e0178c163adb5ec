' Builds a landscape shipping label for a handling unit stock location. The constructor loads the
' label data, throws CacheItemException when the load fails or does not yield a single row, and
' keeps only the location name, type name and composite client name from the first row. The title
' derived from those values is exposed as DocumentFileName. GenerateReport creates a new
' RalnoRoReport on each call, and DetailsSection fills it with the client name, a spacer, a
' barcode and the location name.
Imports GALROREN.Common.DAL
Imports System.Drawing
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures
Imports Silos = GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Reports.StockLocationLabel_HandlingUnit.Custom
	Public Class Report
		Implements IReport

		''' <summary>
		''' Assigned in GenerateReport before DetailsSection writes into it; each call starts a new
		''' report.
		''' </summary>
		Private _report As RalnoRoReport

		Private ReadOnly _reportTitle As String

		Private ReadOnly _stockLocationName As String
		Private ReadOnly _stockLocationTypeName As String
		Private ReadOnly _compositeClientName As String

		Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName


		''' <summary>
		''' Constructor.
		''' </summary>
		''' <param name="stockLocationID">A nullable integer as the handling unit's stock location ID.</param>
		''' <exception cref="CacheItemException">Thrown when cache item error occurred.</exception>
		Public Sub New(stockLocationID As Integer?, Optional WebUID As Integer? = Nothing)
			' The cache item is a local here because nothing after construction reads its table;
			' only the three values copied below are used.
			Dim StockLocation_HandlingUnitLabelCacheItem = DataLayer.StockLocation_HandlingUnitLabel.Get(stockLocationID)

			If Not StockLocation_HandlingUnitLabelCacheItem.Success Then
				Throw New CacheItemException(StockLocation_HandlingUnitLabelCacheItem)
			End If

			' Both checks must pass before Rows(0) is read; the second passes True to
			' CacheItemException to mark the row-count case.
			If Not StockLocation_HandlingUnitLabelCacheItem.IsSingleRow Then
				Throw New CacheItemException(StockLocation_HandlingUnitLabelCacheItem, True)
			End If

			_stockLocationName = StockLocation_HandlingUnitLabelCacheItem.Data.Rows(0).Field(Of String)(silos.StockLocation_HandlingUnitLabel.Fields.STOCKLOCATIONNAME)
			_stockLocationTypeName = StockLocation_HandlingUnitLabelCacheItem.Data.Rows(0).Field(Of String)(silos.StockLocation_HandlingUnitLabel.Fields.STOCKLOCATIONTYPENAME)
			' A DBNull column yields Nothing through Field(Of String), which then prints as an
			' empty headline.
			_compositeClientName = StockLocation_HandlingUnitLabelCacheItem.Data.Rows(0).Field(Of String)(silos.StockLocation_HandlingUnitLabel.Fields.COMPOSITECLIENTNAME)

			' For example, type "Handling Unit" and name "HU5" give "Handling Unit Label - HU5".
			_reportTitle = $"{_stockLocationTypeName} Label - {_stockLocationName}"
			DocumentFileName = _reportTitle
		End Sub

		''' <summary>
		''' Generate RalnoRo report object.
		''' </summary>
		''' <returns>Generated RalnoRo report object.</returns>
		Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
			_report = New RalnoRoReport(Constants.PageTypes.[ShippingLabel_Landscape])

			DetailsSection()

			Return _report
		End Function

		''' <summary>
		''' Detailed section of the report.
		''' </summary>
		Private Sub DetailsSection()
			_report.AddTextSection(_compositeClientName, Nothing, Constants.AlignmentH.MiddleCenter, Constants.AbstractBorderType.None, False, False, 20,,,,,,,, Constants.SpacerType.Full)

			' Separates the client name from the barcode below it.
			_report.AddVerticalSpacerSection(1, 20)

			' The barcode is generated at the library's default size, and its placement is then
			' set through the trailing AddImage arguments.
			_report.AddImage(New Bitmap(New NetBarcode.Barcode(_stockLocationName, NetBarcode.Type.Code128, False).GetImage), Nothing, Constants.AlignmentH.MiddleCenter, 1, 450, 200)

			' Repeats the encoded name as text under the barcode so it can be read without a
			' scanner.
			_report.AddTextSection(_stockLocationName, Nothing, Constants.AlignmentH.MiddleCenter, Constants.AbstractBorderType.None, False, False, 30,,,,,,,, Constants.SpacerType.Full)
		End Sub
	End Class
End Namespace
