' Builds a landscape shipping label for a stock cage location. The constructor fetches the label
' data for the stock location and optional web user ID, and throws CacheItemException if the fetch
' fails or is not a single row. It then copies the location name, type name and composite client
' name from the first row and builds the title used as DocumentFileName. GenerateReport makes a
' new RalnoRoReport each time, and DetailsSection adds the client name, a spacer, a barcode and
' the location name in that order.
Imports GALROREN.Common.DAL
Imports System.Drawing
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures
Imports Silos = GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Reports.StockLocationLabel_StockCage.Custom
	Public Class Report
		Implements IReport

		''' <summary>
		''' Set by GenerateReport immediately before DetailsSection writes into it.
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
		''' <param name="stockLocationID">A nullable integer as the stock cage's stock location ID.</param>
		''' <exception cref="CacheItemException">Thrown when cache item error occurred.</exception>
		Public Sub New(stockLocationID As Integer?, Optional WebUID As Integer? = Nothing)
			' WebUID is forwarded to the data call; the cache item stays local because only the
			' values copied below are needed later.
			Dim StockLocation_StockCageLabelCacheItem = DataLayer.StockLocation_StockCageLabel.Get(stockLocationID, WebUID)

			If Not StockLocation_StockCageLabelCacheItem.Success Then
				Throw New CacheItemException(StockLocation_StockCageLabelCacheItem)
			End If

			' Checked only after Success passes, so Rows(0) is read solely when the result is a
			' successful single row.
			If Not StockLocation_StockCageLabelCacheItem.IsSingleRow Then
				Throw New CacheItemException(StockLocation_StockCageLabelCacheItem, True)
			End If

			_stockLocationName = StockLocation_StockCageLabelCacheItem.Data.Rows(0).Field(Of String)(silos.StockLocation_StockCageLabel.Fields.STOCKLOCATIONNAME)
			_stockLocationTypeName = StockLocation_StockCageLabelCacheItem.Data.Rows(0).Field(Of String)(silos.StockLocation_StockCageLabel.Fields.STOCKLOCATIONTYPENAME)
			' A DBNull column gives Nothing through Field(Of String).
			_compositeClientName = StockLocation_StockCageLabelCacheItem.Data.Rows(0).Field(Of String)(silos.StockLocation_StockCageLabel.Fields.COMPOSITECLIENTNAME)

			' For example, type "Stock Cage" with name "SC2" gives "Stock Cage Label - SC2".
			_reportTitle = $"{_stockLocationTypeName} Label - {_stockLocationName}"
			DocumentFileName = _reportTitle
		End Sub

		''' <summary>
		''' Generate RalnoRo report object.
		''' </summary>
		''' <returns>Generated RalnoRo report object.</returns>
		Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
			_report = New RalnoRoReport(Constants.PageTypes.ShippingLabel_Landscape)

			DetailsSection()

			Return _report
		End Function

		''' <summary>
		''' Detailed section of the report.
		''' </summary>
		Private Sub DetailsSection()
			_report.AddTextSection(_compositeClientName, Nothing, Constants.AlignmentH.MiddleCenter, Constants.AbstractBorderType.None, False, False, 20,,,,,,,, Constants.SpacerType.Full)

			_report.AddVerticalSpacerSection(1, 20)

			' The barcode encodes the location name at the library's default size, and AddImage
			' positions it centred.
			_report.AddImage(New Bitmap(New NetBarcode.Barcode(_stockLocationName, NetBarcode.Type.Code128, False).GetImage), Nothing, Constants.AlignmentH.MiddleCenter, 1, 450, 200)

			' Prints the same name the barcode encodes, at the same size as the client name above.
			_report.AddTextSection(_stockLocationName, Nothing, Constants.AlignmentH.MiddleCenter, Constants.AbstractBorderType.None, False, False, 20,,,,,,,, Constants.SpacerType.Full)
		End Sub
	End Class
End Namespace
