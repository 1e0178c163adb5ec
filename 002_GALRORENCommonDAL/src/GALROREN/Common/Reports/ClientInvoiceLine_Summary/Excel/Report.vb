' Builds a single-grid report of invoiceable activity. The constructor takes eleven optional
' filters and two price flags. It fetches the matching rows from the data layer straight away and
' throws if that fetch fails. GenerateReport then wraps the fetched rows in a new A4 landscape
' report and calls the grid builder. The grid builder defines fifteen columns over the same rows
' and adds them as one section. Because the grid builder reads _report, it must only run after
' GenerateReport has assigned it.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.ClientInvoiceLine_Summary.Excel
  Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

    ''' <summary>
    ''' Assigned on each GenerateReport call and holds Nothing until then.
    ''' </summary>
    Dim _report As RalnoRoReport
    Dim _clientID As Integer?
    Dim _processedFromDate As Date?
    Dim _processedToDate As Date?
    Dim _invoiceLineTypeID As Integer?
    Dim _clientInvoiceID As Integer?
    Dim _hazardousBatteryConsignmentClientID As Integer?
    Dim _assetTypeID As Integer?
    Dim _assetModelID As Integer?
    Dim _smartMeterGroupID As Integer?
    Dim _hazardGroupID As Integer?
    Dim _clientPriceID As Integer?
    Dim _hasClientPrice As Boolean
    Dim _hasNoClientPrice As Boolean
    ''' <summary>
    ''' Holds the result of the single data fetch made in the constructor. Its Data feeds both the
    ''' report and the grid.
    ''' </summary>
    Dim _clientInvoiceLine_SummaryCacheItem As CacheItem
    Dim _DocumentFileName As String = "Invoiceable Activity Report"

    Public ReadOnly Property DocumentFileName As String Implements Interfaces.IReport.DocumentFileName
      Get
        Return _DocumentFileName
      End Get
    End Property

    ''' <summary>
    ''' Every filter value is stored as given, so Nothing stays Nothing. The values are not
    ''' validated here, including the date range and the two price flags.
    ''' </summary>
    Sub New(ClientID As Integer?, ProcessedFromDate As Date?, ProcessedToDate As Date?, InvoiceLineTypeID As Integer?, ClientInvoiceID As Integer?, HazardousBatteryConsignmentClientID As Integer?, AssetTypeID As Integer?, AssetModelID As Integer?, SmartMeterGroupID As Integer?, HazardGroupID As Integer?, ClientPriceID As Integer?, HasClientPrice As Boolean, HasNoClientPrice As Boolean)
      _clientID = ClientID
      _processedFromDate = ProcessedFromDate
      _processedToDate = ProcessedToDate
      _invoiceLineTypeID = InvoiceLineTypeID
      _clientInvoiceID = ClientInvoiceID
      _hazardousBatteryConsignmentClientID = HazardousBatteryConsignmentClientID
      _assetTypeID = AssetTypeID
      _assetModelID = AssetModelID
      _smartMeterGroupID = SmartMeterGroupID
      _hazardGroupID = HazardGroupID
      _clientPriceID = ClientPriceID
      _hasClientPrice = HasClientPrice
      _hasNoClientPrice = HasNoClientPrice
      ' Fetching here rather than in GenerateReport makes a bad request fail at construction. It
      ' also means every later GenerateReport call reuses the same rows. The data layer takes the
      ' filters in its own order, starting with the two processed dates. A new filter must
      ' therefore be slotted in to match that signature, not the constructor's order.
      _clientInvoiceLine_SummaryCacheItem = APSV.DataLayer.ClientInvoiceLine_Summary.Get(_processedFromDate, _processedToDate, _assetModelID, _assetTypeID, _clientID, _clientPriceID, _hasClientPrice, _hasNoClientPrice, _hazardGroupID, _invoiceLineTypeID, _smartMeterGroupID, _clientInvoiceID, _hazardousBatteryConsignmentClientID)
      ' An unsuccessful fetch ends construction with a CacheItemException carrying the failed
      ' item, so no Report instance exists after a failed fetch.
      If Not _clientInvoiceLine_SummaryCacheItem.Success Then Throw New CacheItemException(_clientInvoiceLine_SummaryCacheItem, False)
    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements Interfaces.IReport.GenerateReport
      ' A fresh report is built on each call and replaces any earlier one, so repeated calls do
      ' not stack sections.
      _report = New RalnoRoReport(PageTypes.A4_Landscape, _clientInvoiceLine_SummaryCacheItem.Data)

      ' Must follow the assignment above, because the grid reads _report.PageType and adds itself
      ' to _report.
      ClientInvoiceLine_SummaryGrid()

      Return _report
    End Function

    Private Sub ClientInvoiceLine_SummaryGrid()
      ' The grid is bound to the same row set as the report. Its aggregate row is labelled
      ' "Total", and only columns given a summary type contribute to it.
      Dim ralnoRoReportGridSection As New GridSection(_report.PageType, _clientInvoiceLine_SummaryCacheItem.Data, borders:=AbstractBorderType.All, headerFontSize:=8, aggregateLeftHandSideText:="Total")
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.CLIENTNAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Client", width:=150)
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.INVOICELINETYPENAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Invoice Line Type", width:=150)
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.INVOICEREF, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Statement Ref", width:=90)
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.CLIENTPRICEREF, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Client Price Ref", width:=150)
      ' The format shows a two-digit day, abbreviated month and four-digit year. It is applied
      ' even though the column is declared as a text column.
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.PROCESSEDDATE, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleCenter, caption:="Processed Date", format:="{0:dd MMM yyyy}", width:=90)
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Hazardous Battery Consignment Client", width:=150)
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.ASSETTYPENAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Asset Type", width:=90)
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.ASSETMODELNAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Model", width:=150)
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.SMARTMETERGROUPNAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Smart Meter Group", width:=90)
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.HAZARDGROUPNAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Hazard Group", width:=90)
      ' c2 renders currency in the current culture with two decimals, so 12.5 shows as 12.50 with
      ' that culture's symbol.
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.CLIENTPRICE, ColumnType.MaskedColumn, headerAlignment:=AlignmentH.MiddleRight, caption:="Item Price", width:=90, format:="{0:c2}")
      ' p2 multiplies by 100 before formatting, so a stored 0.125 shows as 12.50 percent. The
      ' field is therefore read as a fraction, not a whole percentage.
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.MARKUPPERCENT, ColumnType.MaskedColumn, headerAlignment:=AlignmentH.MiddleRight, caption:="Markup (%)", width:=90, format:="{0:p2}")
      ' This column is summed into the Total row. The format groups thousands and keeps up to
      ' three decimals without trailing zeros, so 1234.5 shows as 1,234.5 and 12 shows as 12.
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.ITEMQTY, ColumnType.MaskedColumn, columnSummaryType:=ColumnSummaryType.Sum, headerAlignment:=AlignmentH.MiddleRight, caption:="Item Qty", width:=90, format:="{0:###,0.###}")
      ' This is the second summed column. Together with Item Qty, it supplies the only values in
      ' the Total row.
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.TOTALPRICEEXCVAT, ColumnType.MaskedColumn, columnSummaryType:=ColumnSummaryType.Sum, headerAlignment:=AlignmentH.MiddleRight, caption:="Total Price", width:=90, format:="{0:c2}")
      ralnoRoReportGridSection.AddColumn(DAL.Silos.ClientInvoiceLine_Summary.Fields.CLIENTINVOICELINESTATUSNAME, ColumnType.TextColumn, headerAlignment:=AlignmentH.MiddleLeft, caption:="Status", width:=150)

      ' A short spacer follows the grid, which is the only section this report receives.
      _report.AddSection(ralnoRoReportGridSection, SpacerType.Short)
    End Sub

  End Class
End Namespace
