' Builds a report listing the lines of one client invoice. The constructor fetches the rows for
' the given invoice ID and throws if the fetch fails. GenerateReport wraps those rows in a new A4
' landscape report and adds a seven-column grid as its only section. The grid builder depends on
' GenerateReport having set _report first.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.ClientInvoiceSummaryLine.Excel
  Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

    Dim _report As RalnoRoReport
    Dim _clientInvoiceID As Integer?
    Dim _clientInvoiceSummaryLineCacheItem As CacheItem
    Dim _DocumentFileName As String = "Invoice Lines Report"

    Public ReadOnly Property DocumentFileName As String Implements Interfaces.IReport.DocumentFileName
      Get
        Return _DocumentFileName
      End Get
    End Property

    ''' <summary>
    ''' The ID is nullable and is passed to the data layer unchanged. What a Nothing ID returns is
    ''' decided by that layer.
    ''' </summary>
    Sub New(ClientInvoiceID As Integer?)
      _clientInvoiceID = ClientInvoiceID
      ' The only fetch happens here, so every GenerateReport call on this instance renders the
      ' same rows.
      _clientInvoiceSummaryLineCacheItem = APSV.DataLayer.ClientInvoiceSummaryLine.Get(_clientInvoiceID)
      ' On failure, construction ends with a CacheItemException holding the failed item, so no
      ' instance is left without fetched data.
      If Not _clientInvoiceSummaryLineCacheItem.Success Then Throw New CacheItemException(_clientInvoiceSummaryLineCacheItem, False)
    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements Interfaces.IReport.GenerateReport
      ' A new report is built per call and replaces any earlier one, so sections never accumulate
      ' across calls.
      _report = New RalnoRoReport(PageTypes.A4_Landscape, _clientInvoiceSummaryLineCacheItem.Data)

      ClientInvoiceSummaryLineGrid()

      Return _report
    End Function

    Private Sub ClientInvoiceSummaryLineGrid()
      Dim ralnoRoReportGridSection As New GridSection(_report.PageType, _clientInvoiceSummaryLineCacheItem.Data, borders:=AbstractBorderType.All, headerFontSize:=8, aggregateLeftHandSideText:="Total")
      ' f0 shows the line number with no decimals, so 3 shows as 3 and 2.6 rounds to 3.
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine.Fields.INVOICELINENO, ColumnType.MaskedColumn, headerAlignment:=AlignmentH.MiddleRight, caption:="Line No", width:=60, format:="{0:f0}")
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine.Fields.INVOICELINETYPENAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Invoice Line Type", width:=250)
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine.Fields.ASSETTYPENAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Asset Type", width:=120)
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine.Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Consignment Client", width:=200)
      ' Unlike the total column, this one has no summary type, so quantities are not added to the
      ' Total row.
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine.Fields.ITEMQTY, ColumnType.MaskedColumn, headerAlignment:=AlignmentH.MiddleRight, caption:="Item Qty", width:=60, format:="{0:###,0.###}")
      ' The line break in the caption splits the header over two lines. This is the only summed
      ' column, so it alone fills the Total row.
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine.Fields.TOTALPRICEEXCVAT, ColumnType.MaskedColumn, columnSummaryType:=ColumnSummaryType.Sum, headerAlignment:=AlignmentH.MiddleRight, caption:="Total" & vbCrLf & "Exc VAT", width:=90, format:="{0:c2}")
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine.Fields.CLIENTINVOICELINESTATUSNAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Status", width:=150)

      _report.AddSection(ralnoRoReportGridSection, SpacerType.Short)
    End Sub

  End Class
End Namespace
