' Builds a portrait shipping label for a delivery pallet stock location. The constructor loads the
' label data through DataLayer and throws CacheItemException if the load fails or does not yield a
' single row. It then copies the location name, type name and sales order number from the first
' row and derives the document file name from them. GenerateReport creates a fresh RalnoRoReport
' each time it is called. DetailsSection then stacks these onto it from top to bottom: the order
' number, a handling notice, a field list, a barcode and the location name.
Imports GALROREN.Common.DAL
Imports System.Drawing
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures
Imports Silos = GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Reports.StockLocationLabel_DeliveryPallet.Custom
	Public Class Report
		Implements IReport

		''' <summary>
		''' Replaced on every GenerateReport call, and DetailsSection writes into it, so it must be
		''' assigned before DetailsSection runs.
		''' </summary>
		Private _report As RalnoRoReport

		Private ReadOnly _reportTitle As String

		''' <summary>
		''' Kept after construction because DetailsSection binds the list section to its Data table.
		''' </summary>
		Private ReadOnly _StockLocation_DeliveryPalletLabelCacheItem As DAL.Framework.CacheItem
		Private ReadOnly _stockLocationName As String
		Private ReadOnly _stockLocationTypeName As String
		Private ReadOnly _salesOrderNo As Integer?

		Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName


		''' <summary>
		''' Constructor.
		''' </summary>
		''' <param name="stockLocationID">A nullable integer as the delivery pallet's stock location ID.</param>
		''' <exception cref="CacheItemException">Thrown when cache item error occurred.</exception>
		Public Sub New(stockLocationID As Integer?)
			_StockLocation_DeliveryPalletLabelCacheItem = DataLayer.StockLocation_DeliveryPalletLabel.Get(stockLocationID)

			' Checked before IsSingleRow, so a failed load is reported as a failure rather than as
			' a row-count problem; both checks must pass before Rows(0) is read below.
			If Not _StockLocation_DeliveryPalletLabelCacheItem.Success Then
				Throw New CacheItemException(_StockLocation_DeliveryPalletLabelCacheItem)
			End If

			If Not _StockLocation_DeliveryPalletLabelCacheItem.IsSingleRow Then
				Throw New CacheItemException(_StockLocation_DeliveryPalletLabelCacheItem, True)
			End If

			' Field(Of String) yields Nothing for a DBNull column, so the name can be Nothing from
			' here on.
			_stockLocationName = _StockLocation_DeliveryPalletLabelCacheItem.Data.Rows(0).Field(Of String)(silos.StockLocation_DeliveryPalletLabel.Fields.STOCKLOCATIONNAME)
			_stockLocationTypeName = _StockLocation_DeliveryPalletLabelCacheItem.Data.Rows(0).Field(Of String)(silos.StockLocation_DeliveryPalletLabel.Fields.STOCKLOCATIONTYPENAME)
			' Read as Integer? so a DBNull sales order number becomes an empty nullable instead of
			' throwing a cast error.
			_salesOrderNo = _StockLocation_DeliveryPalletLabelCacheItem.Data.Rows(0).Field(Of Integer?)(silos.StockLocation_DeliveryPalletLabel.Fields.SALESORDERNO)

			' For example, type "Delivery Pallet" and name "DP01" give "Delivery Pallet Label -
			' DP01"; a Nothing part becomes an empty segment.
			_reportTitle = $"{_stockLocationTypeName} Label - {_stockLocationName}"
			DocumentFileName = _reportTitle
		End Sub

		''' <summary>
		''' Generate RalnoRo report object.
		''' </summary>
		''' <returns>Generated RalnoRo report object.</returns>
		Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
			_report = New RalnoRoReport(Constants.PageTypes.[ShippingLabel_Portrait])

			DetailsSection()

			Return _report
		End Function

		''' <summary>
		''' Detailed section of the report.
		''' </summary>
		Private Sub DetailsSection()
			' An Integer? with no value returns an empty string from ToString, so a pallet without
			' a sales order prints a blank headline instead of failing.
			_report.AddTextSection(_salesOrderNo.ToString, Nothing, Constants.AlignmentH.MiddleCenter, Constants.AbstractBorderType.None, True, False, 90,,,,,,,, Constants.SpacerType.None)

			_report.AddTextSection("Please use cut resistant gloves when opening the box", Nothing, Constants.AlignmentH.MiddleCenter, Constants.AbstractBorderType.None, False, False, 11,,,,,,,, Constants.SpacerType.Full)

			' Bound to the whole table that passed the IsSingleRow check; each item below pairs a
			' caption with a column of that row.
			Dim LS As New ListSection(_report.PageType, _StockLocation_DeliveryPalletLabelCacheItem.Data, Nothing, 20)

			With LS.NewColumn(100,, 20, 30)
				.AddItem("Site ID:", silos.StockLocation_DeliveryPalletLabel.Fields.LOCATIONNAME)
				.AddItem("Client:", silos.StockLocation_DeliveryPalletLabel.Fields.CONSIGNMENTCLIENTNAME)
				.AddItem("Originator:", silos.StockLocation_DeliveryPalletLabel.Fields.ORIGINATORCLIENTNAME)
				.AddItem("Order No:", silos.StockLocation_DeliveryPalletLabel.Fields.SALESORDERNOTEXT)
				.AddItem("Pallet:", silos.StockLocation_DeliveryPalletLabel.Fields.STOCKLOCATIONNOTEXT)
			End With

			_report.AddSection(LS)

			' The barcode encodes the same name that the next text section prints, so the label
			' can be read both by scanner and by eye.
			_report.AddImage(New Bitmap(New NetBarcode.Barcode(_stockLocationName, NetBarcode.Type.Code128, False, 350, 120).GetImage))

			_report.AddTextSection(_stockLocationName, Nothing, Constants.AlignmentH.MiddleCenter, Constants.AbstractBorderType.None, False, False, 30,,,,,,,, Constants.SpacerType.Full)
		End Sub
	End Class
End Namespace
