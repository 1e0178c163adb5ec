' Builds a single-grid A4 landscape report of debit and credit invoice line types, optionally
' narrowed by an invoice type ID. The constructor fetches the list from the data layer straight
' away and throws if the fetch fails, so a failed load shows up before any rendering.
' GenerateReport then creates the report over the fetched data and adds one grid built from that
' same data.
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

Namespace Global.GALROREN.Common.Reports.DebitCreditInvoiceLineType.Excel

	Public Class Report
		Implements IReport

		Private _report As RalnoRoReport

		''' <summary>
		''' Nullable, so it may be Nothing; it is kept only to be handed unchanged to the list
		''' fetch.
		''' </summary>
		Private ReadOnly _invoiceTypeID As Integer?
		Private ReadOnly _debitCreditInvoiceLineType_ListCacheItem As CacheItem
		Public ReadOnly Property DocumentFileName As String = "Debit & Credit Invoice Line Types Report" Implements IReport.DocumentFileName

		Public Sub New(ByVal InvoiceTypeID As Integer?)

			_invoiceTypeID = InvoiceTypeID
			_debitCreditInvoiceLineType_ListCacheItem = APSV.DataLayer.DebitCreditInvoiceLineType_List.Get(_invoiceTypeID)

			' Turning an unsuccessful cache item into an exception here lets GenerateReport assume
			' Data loaded.
			If Not _debitCreditInvoiceLineType_ListCacheItem.Success Then Throw New CacheItemException(_debitCreditInvoiceLineType_ListCacheItem)

		End Sub

		Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

			' _report must be set before the grid method runs, because that method reads its
			' PageType and adds its section to it. Each call builds a fresh report in place of the
			' last one.
			_report = New RalnoRoReport(PageTypes.A4_Landscape, _debitCreditInvoiceLineType_ListCacheItem.Data)
			DebitCreditInvoiceLineType_ListGrid()
			Return _report

		End Function

		'	debitcreditinvoicelinetype_list
		Private Sub DebitCreditInvoiceLineType_ListGrid()
			' The grid takes the report's page type and the same fetched data, so its rows match
			' the report's data source.
			Dim _debitCreditInvoiceLineType_ListGrid As New GridSection(_report.PageType, _debitCreditInvoiceLineType_ListCacheItem.Data, AbstractBorderType.All, False, fontSize:=8)
			_debitCreditInvoiceLineType_ListGrid.AddColumn(DebitCreditInvoiceLineType_List.Fields.INVOICETYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Invoice Type", width:=90)
			_debitCreditInvoiceLineType_ListGrid.AddColumn(DebitCreditInvoiceLineType_List.Fields.LINETYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Line Type", width:=150)
			_debitCreditInvoiceLineType_ListGrid.AddColumn(DebitCreditInvoiceLineType_List.Fields.ISNCRREFREQ, ColumnType.CheckboxColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleCenter, caption:="NCR Ref Req?", width:=60) 'isncrrefreq

			_debitCreditInvoiceLineType_ListGrid.AddColumn(DebitCreditInvoiceLineType_List.Fields.NOMINALCODE, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Nominal Code", width:=90)
			_debitCreditInvoiceLineType_ListGrid.AddColumn(DebitCreditInvoiceLineType_List.Fields.LASTUPDATEDBYUSERINITALS, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Last Updated By", width:=90)
			' The vbCrLf puts the header on two lines. The pattern shows day, short month name,
			' four-digit year and 24-hour time, with no seconds.
			_debitCreditInvoiceLineType_ListGrid.AddColumn(DebitCreditInvoiceLineType_List.Fields.LASTUPDATEDDATETIME, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleCenter, caption:="Last Updated" & vbCrLf & "Date/Time", format:="{0:dd MMM yyyy HH:mm}", width:=120)

			_report.AddSection(_debitCreditInvoiceLineType_ListGrid)
		End Sub

	End Class

End Namespace
