' Builds a portrait shipping label for a dispatch pallet stock location. The constructor fetches
' the label data for the given stock location and optional web user ID. It throws
' CacheItemException when the fetch fails or does not return a single row, then reads the location
' name, type name and dispatch order text from the first row. GenerateReport creates a new
' RalnoRoReport on each call and lets DetailsSection add the sections in order: the order text, a
' field list, a barcode and the location name.
Imports GALROREN.Common.DAL
Imports System.Drawing
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures
Imports Silos = GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Reports.StockLocationLabel_DispatchPallet.Custom
	Public Class Report
		Implements IReport

		Private _report As RalnoRoReport

		Private ReadOnly _reportTitle As String

		''' <summary>
		''' Kept as a field because DetailsSection binds the list section to its Data table after
		''' construction.
		''' </summary>
		Private ReadOnly _StockLocation_DispatchPalletLabelCacheItem As DAL.Framework.CacheItem
		Private ReadOnly _stockLocationName As String
		Private ReadOnly _stockLocationTypeName As String
		Private ReadOnly _dispatchOrderNoText As String

		Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName


		''' <summary>
		''' Constructor.
		''' </summary>
		''' <param name="stockLocationID">A nullable integer as the dispatch pallet's stock location ID.</param>
		''' <exception cref="CacheItemException">Thrown when cache item error occurred.</exception>
		Public Sub New(stockLocationID As Integer?, Optional webUID As Integer? = Nothing)
			' webUID is forwarded to the data call and is Nothing when the caller omits it.
			_StockLocation_DispatchPalletLabelCacheItem = DataLayer.StockLocation_DispatchPalletLabel.Get(stockLocationID, webUID)

			' Success is tested before IsSingleRow; only after both pass is it valid to read
			' Rows(0).
			If Not _StockLocation_DispatchPalletLabelCacheItem.Success Then
				Throw New CacheItemException(_StockLocation_DispatchPalletLabelCacheItem)
			End If

			If Not _StockLocation_DispatchPalletLabelCacheItem.IsSingleRow Then
				Throw New CacheItemException(_StockLocation_DispatchPalletLabelCacheItem, True)
			End If

			_stockLocationName = _StockLocation_DispatchPalletLabelCacheItem.Data.Rows(0).Field(Of String)(silos.StockLocation_DispatchPalletLabel.Fields.STOCKLOCATIONNAME)
			_stockLocationTypeName = _StockLocation_DispatchPalletLabelCacheItem.Data.Rows(0).Field(Of String)(silos.StockLocation_DispatchPalletLabel.Fields.STOCKLOCATIONTYPENAME)
			' Read as a string, so it is printed exactly as stored with no conversion; a DBNull
			' column gives Nothing.
			_dispatchOrderNoText = _StockLocation_DispatchPalletLabelCacheItem.Data.Rows(0).Field(Of String)(silos.StockLocation_DispatchPalletLabel.Fields.DISPATCHORDERNOTEXT)

			' For example, type "Dispatch Pallet" with name "DSP7" gives "Dispatch Pallet Label -
			' DSP7", which also becomes DocumentFileName.
			_reportTitle = $"{_stockLocationTypeName} Label - {_stockLocationName}"
			DocumentFileName = _reportTitle
		End Sub

		''' <summary>
		''' Generate RalnoRo report object.
		''' </summary>
		''' <returns>Generated RalnoRo report object.</returns>
		Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
			' A new report is created on every call, so calling GenerateReport twice never adds
			' duplicate sections to one report.
			_report = New RalnoRoReport(Constants.PageTypes.[ShippingLabel_Portrait])

			DetailsSection()

			Return _report
		End Function

		''' <summary>
		''' Detailed section of the report.
		''' </summary>
		Private Sub DetailsSection()
			_report.AddTextSection(_dispatchOrderNoText,, Constants.AlignmentH.MiddleCenter, Constants.AbstractBorderType.None, False, False, 40,,,,,,,, Constants.SpacerType.Full)

			' Bound to the table checked in the constructor; each AddItem below names one of its
			' columns under a caption.
			Dim LS As New ListSection(_report.PageType, _StockLocation_DispatchPalletLabelCacheItem.Data, Nothing, 20,,, 10)

			With LS.NewColumn(80,, 10, 30)
				.AddItem("Client:", silos.StockLocation_DispatchPalletLabel.Fields.COMPOSITECONSIGNMENTCLIENTNAME)
				.AddItem("Owner:", silos.StockLocation_DispatchPalletLabel.Fields.OWNERCLIENTNAME,,,,,,,,,,,,,,,, True)
				.AddItem("Dispatch To:", silos.StockLocation_DispatchPalletLabel.Fields.DISPATCHTOCLIENTNAME)
				.AddItem("Address:", silos.StockLocation_DispatchPalletLabel.Fields.DISPATCHTOSHORTADDRESS)
				' The composite format prints the timestamp as day/month/year followed by 24-hour
				' hours and minutes.
				.AddItem("Created:", silos.StockLocation_DispatchPalletLabel.Fields.ADDEDDATETIME,,, "{0:dd/MM/yyyy HH:mm}")
			End With

			_report.AddSection(LS)

			' The barcode holds the stock location name that the text below repeats in readable
			' form.
			_report.AddImage(New Bitmap(New NetBarcode.Barcode(_stockLocationName, NetBarcode.Type.Code128, False, 350, 200).GetImage))

			_report.AddTextSection(_stockLocationName,, Constants.AlignmentH.MiddleCenter, Constants.AbstractBorderType.None, False, False, 25,,,,,,,, Constants.SpacerType.Full)
		End Sub
	End Class
End Namespace
