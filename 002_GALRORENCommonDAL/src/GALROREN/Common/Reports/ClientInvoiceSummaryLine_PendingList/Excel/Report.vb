' Builds a landscape A4 grid report of pending client invoice summary lines, filtered by client,
' sales order, invoice group, invoice line type, asset type and hazardous battery client. The
' constructor stores the filters and fetches the data straight away, throwing if the fetch fails,
' so a constructed Report always holds successfully loaded data. GenerateReport then wraps that
' data in a new RalnoRoReport and adds one grid section whose columns are bound to the data's
' fields. The grid step reads the report's page type, so it only works after GenerateReport has
' created the report.
Imports GALROREN.Common.DAL
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Reports.Common
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants

Namespace Global.GALROREN.Common.Reports.ClientInvoiceSummaryLine_PendingList.Excel
  Public Class Report : Implements IReport

    ''' <summary>
    ''' Each GenerateReport call creates this afresh; it stays Nothing until the first call.
    ''' </summary>
    Private _report As RalnoRoReport
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _salesOrderID As Integer?
    Private ReadOnly _clientInvoiceGroupID As Integer?
    Private ReadOnly _invoiceLineTypeID As Integer?
    Private ReadOnly _assetTypeID As Integer?
    Private ReadOnly _hazardousBatteryConsignmentClientID As Integer?
    ''' <summary>
    ''' Holds the result of the fetch made in the constructor; both the report and the grid section
    ''' read its Data.
    ''' </summary>
    Private ReadOnly _clientInvoiceSummaryLine_PendingListCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String = "Pending Invoice Lines Report" Implements IReport.DocumentFileName

    Sub New(ClientID As Integer?, SalesOrderID As Integer?, ClientInvoiceGroupID As Integer?, InvoiceLineTypeID As Integer?, AssetTypeID As Integer?, HazardousBatteryConsignmentClientID As Integer?)
      _clientID = ClientID
      _salesOrderID = SalesOrderID
      _clientInvoiceGroupID = ClientInvoiceGroupID
      _invoiceLineTypeID = InvoiceLineTypeID
      _assetTypeID = AssetTypeID
      _hazardousBatteryConsignmentClientID = HazardousBatteryConsignmentClientID

      ' Get takes the filters in its own order, starting with asset type, which differs from the
      ' constructor's order, so any new filter must be placed to match Get's parameters.
      _clientInvoiceSummaryLine_PendingListCacheItem = DataLayer.ClientInvoiceSummaryLine_PendingList.Get(_assetTypeID, _clientID, _hazardousBatteryConsignmentClientID, _invoiceLineTypeID,  _clientInvoiceGroupID, _salesOrderID)
      ' Failing here stops construction, so callers never receive a Report whose data could not be
      ' loaded.
      If Not _clientInvoiceSummaryLine_PendingListCacheItem.Success Then
        Throw New CacheItemException(_clientInvoiceSummaryLine_PendingListCacheItem)
      End If
    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
      _report = New RalnoRoReport(PageTypes.A4_Landscape, _clientInvoiceSummaryLine_PendingListCacheItem.Data)

      ClientInvoiceSummaryLine_PendingListGrid()

      Return _report
    End Function
    
    Private Sub ClientInvoiceSummaryLine_PendingListGrid()
      ' The grid takes the report's page type, so it must run after the report exists; columns
      ' appear left to right in the order they are added.
      Dim gridSection As GridSection = New GridSection(_report.PageType, _clientInvoiceSummaryLine_PendingListCacheItem.Data, AbstractBorderType.HorizontalLines)
      gridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.CLIENTNAME, ColumnType.TextColumn , alignment:=AlignmentH.MiddleLeft , caption:="Client", width:=150)
      ' vbNewLine splits the caption over two header lines; f0 shows the order number with no
      ' decimals, so 1042 prints as 1042.
      gridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.SALESORDERNO, ColumnType.MaskedColumn , alignment:=AlignmentH.MiddleRight , caption:="Consignment" & vbNewLine & "Order No", width:=60 , format:="{0:f0}")
      gridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.CLIENTINVOICEGROUPNAME, ColumnType.TextColumn , alignment:=AlignmentH.MiddleLeft , caption:="Invoice Group", width:=90)
      gridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.INVOICELINETYPENAME, ColumnType.TextColumn , alignment:=AlignmentH.MiddleLeft , caption:="Invoice Line Type", width:=150)
      gridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.ASSETTYPENAME, ColumnType.TextColumn , alignment:=AlignmentH.MiddleLeft , caption:="Asset Type", width:=90)
      gridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME, ColumnType.TextColumn , alignment:=AlignmentH.MiddleLeft , caption:="Hazardous Battery" & vbNewLine & "Client", width:=150)
      ' ###,0.### groups thousands and shows up to three decimals only when present: 12345.5
      ' prints as 12,345.5 and 3 prints as 3.
      gridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.ITEMQTY, ColumnType.MaskedColumn , alignment:=AlignmentH.MiddleRight , caption:="Item" & vbNewLine & "Qty", width:=90 , format:="{0:###,0.###}")
      ' c2 formats the value as currency with two decimals, using the current culture's symbol and
      ' separators.
      gridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.TOTALPRICEEXCVAT, ColumnType.MaskedColumn , alignment:=AlignmentH.MiddleRight , caption:="Total" & vbNewLine & "Exc VAT", width:=90 , format:="{0:c2}")
      gridSection.AddColumn(DAL.Silos.ClientInvoiceSummaryLine_PendingList.Fields.CLIENTINVOICELINESTATUSNAME, ColumnType.TextColumn , alignment:=AlignmentH.MiddleLeft , caption:="Status", width:=150)
      _report.AddSection(gridSection)
    End Sub

  End Class
End Namespace
