' Builds a landscape A4 grid report of client invoice line export rows. The constructor fetches
' those rows once from the data layer's export list, using twenty filter values, and throws a
' CacheItemException if the returned cache item reports failure. A constructed Report therefore
' always holds a successful fetch. GenerateReport then wraps that data in a new report and calls
' the grid builder. The grid builder defines the columns and adds the grid as the report's one
' section, so _report must exist before it runs.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.ClientInvoiceLine.Excel
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Assigned anew on each GenerateReport call. The grid builder reads its PageType and adds
        ''' its section to it, so calling the builder before this is set would fail.
        ''' </summary>
        Private _report As RalnoRoReport

        ''' <summary>
        ''' The filter fields are set once in the constructor and passed unchanged to the export
        ''' list fetch. Nothing else in the class reads them.
        ''' </summary>
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _clientInvoiceID As Integer?
        Private ReadOnly _invoiceLineTypeID As Integer?
        Private ReadOnly _processedDate As Date?
        Private ReadOnly _hazardousBatteryConsignmentClientID As Integer?
        Private ReadOnly _assetTypeID As Integer?
        Private ReadOnly _assetModelID As Integer?
        Private ReadOnly _smartMeterGroupID As Integer?
        Private ReadOnly _hazardGroupID As Integer?
        Private ReadOnly _clientPriceID As Integer?
        ''' <summary>
        ''' The two price flags are independent Booleans passed straight through. The constructor
        ''' does not check them against each other or against _clientPriceID.
        ''' </summary>
        Private ReadOnly _hasClientPrice As Boolean
        Private ReadOnly _hasNoClientPrice As Boolean
        Private ReadOnly _assetSerialNo As String
        Private ReadOnly _serviceContractID As Integer?
        Private ReadOnly _salesOrderID As Integer?
        Private ReadOnly _clientInvoiceGroupID As Integer?
        Private ReadOnly _dispatchOrderNo As Integer?
        Private ReadOnly _dispatchLoadNo As Integer?
        Private ReadOnly _certificateNo As Integer?
        Private ReadOnly _stockLocationName As String

        ''' <summary>
        ''' Holds the fetched result. Its Data is handed both to the report and to the grid, so both
        ''' always show the same rows.
        ''' </summary>
        Private ReadOnly _clientInvoiceLine_ExportListCacheItem As CacheItem

        ''' <summary>
        ''' The data fetch happens here rather than in GenerateReport, so a bad filter combination
        ''' or a data-layer failure surfaces when the report is constructed.
        ''' </summary>
        Public Sub New(ClientID As Integer?, ClientInvoiceID As Integer?, InvoiceLineTypeID As Integer?, ProcessedDate As Date?, HazardousBatteryConsignmentClientID As Integer?, AssetTypeID As Integer?, AssetModelID As Integer?,
                       SmartMeterGroupID As Integer?, HazardGroupID As Integer?, ClientPriceID As Integer?, HasClientPrice As Boolean, HasNoClientPrice As Boolean, AssetSerialNo As String, ServiceContractID As Integer?, SalesOrderID As Integer?,
                       ClientInvoiceGroupID As Integer?, DispatchOrderNo As Integer?, DispatchLoadNo As Integer?, CertificateNo As Integer?, StockLocationName As String)

            _clientID = ClientID
            _clientInvoiceID = ClientInvoiceID
            _invoiceLineTypeID = InvoiceLineTypeID
            _processedDate = ProcessedDate
            _hazardousBatteryConsignmentClientID = HazardousBatteryConsignmentClientID
            _assetTypeID = AssetTypeID
            _assetModelID = AssetModelID
            _smartMeterGroupID = SmartMeterGroupID
            _hazardGroupID = HazardGroupID
            _clientPriceID = ClientPriceID
            _hasClientPrice = HasClientPrice
            _hasNoClientPrice = HasNoClientPrice
            _assetSerialNo = AssetSerialNo
            _serviceContractID = ServiceContractID
            _salesOrderID = SalesOrderID
            _clientInvoiceGroupID = ClientInvoiceGroupID
            _dispatchOrderNo = DispatchOrderNo
            _dispatchLoadNo = DispatchLoadNo
            _certificateNo = CertificateNo
            _stockLocationName = StockLocationName

            ' The argument order differs from the constructor's. The first seventeen follow
            ' alphabetical order of the field names, then come the two price flags and finally
            ' _clientInvoiceGroupID. Any new filter must match Get's own parameter order, not the
            ' constructor's.
            _clientInvoiceLine_ExportListCacheItem = Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.Get(_assetModelID, _assetSerialNo, _assetTypeID, _certificateNo, _clientID, _clientInvoiceID, _clientPriceID, _dispatchLoadNo, _dispatchOrderNo,
                                                                                                       _hazardGroupID, _hazardousBatteryConsignmentClientID, _invoiceLineTypeID, _processedDate, _salesOrderID, _serviceContractID, _smartMeterGroupID, _stockLocationName,
                                                                                                       _hasClientPrice, _hasNoClientPrice, _clientInvoiceGroupID)
            ' Only Success is checked before throwing. Data is not inspected here, so an empty
            ' successful result still produces a report with no rows.
            If Not _clientInvoiceLine_ExportListCacheItem.Success Then
                Throw New CacheItemException(_clientInvoiceLine_ExportListCacheItem, False, False)
            End If

        End Sub

        ''' <summary>
        ''' The file name is fixed and does not change with any filter value.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Invoiceable Activity Breakdown Report" Implements IReport.DocumentFileName

        ''' <summary>
        ''' Each call builds a fresh report from the same cached data, so repeated calls do not add
        ''' duplicate grids to one report.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

            ' The page type chosen here is read back by the grid builder through _report.PageType,
            ' so the grid's layout follows this setting.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _clientInvoiceLine_ExportListCacheItem.Data)

            ClientInvoiceLine_ExportListGrid()

            Return _report

        End Function

        Private Sub ClientInvoiceLine_ExportListGrid()
            ' The grid is bound to the same Data as the report and is drawn with horizontal line
            ' borders.
            Dim grid As New GridSection(_report.PageType, _clientInvoiceLine_ExportListCacheItem.Data, AbstractBorderType.HorizontalLines)

            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.ClientName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Client", width:=150)
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.InvoiceLineTypeName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Invoice Line Type", width:=150)
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.ClientPriceRef, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Client Price Ref", width:=150)
            ' The "dd MMM yyyy" pattern shows a two-digit day, an abbreviated month name and a
            ' four-digit year. The time of day is dropped, and month names follow the current
            ' culture.
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.ProcessedDate, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Processed Date", width:=90, format:="{0:dd MMM yyyy}")
            ' vbCrLf splits the header into two lines, which lets the longer caption fit.
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.HazardousBatteryConsignmentClientName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Hazardous Battery" & vbCrLf & "ConsignmentClient", width:=150)
            ' Item Qty is the only column with a Sum summary. Its format shows up to three
            ' decimals and omits trailing zeros, so 1234.5 prints as "1,234.5" and 2 prints as
            ' "2".
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.ItemQty, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleCenter, "Item Qty", width:=90, format:="{0:###,0.###}")
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.AssetTypeName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset Type", width:=90)
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.AssetModelName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Model", width:=150)
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.SmartMeterGroupName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Smart Meter Group", width:=90)
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.HazardGroupName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Hazard Group", width:=90)
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.AssetSerialNo, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Serial No", width:=90)
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.ServiceContractName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Service Contract", width:=150)
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.ServiceItemName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Service Step", width:=150)
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.FailureCode, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Failure Code", width:=150)
            ' "f0" rounds to a whole number without group separators, so order 12345 prints as
            ' "12345", not "12,345". This keeps the narrow 60-wide column compact.
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.SalesOrderNo, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Consignment" & vbCrLf & "Order No", width:=60, format:="{0:f0}")
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.ClientInvoiceGroupName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Invoice Group", width:=100)
            ' The dispatch order, dispatch load and certificate columns use the same "f0" pattern,
            ' so their numbers also print without separators.
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.DispatchOrderNo, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Dispatch" & vbCrLf & "Order No", width:=60, format:="{0:f0}")
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.DispatchLoadNo, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Dispatch" & vbCrLf & "Load No", width:=60, format:="{0:f0}")
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.StocktakeRef, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Stocktake Ref", width:=90)
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.CertificateNo, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Destruction" & vbCrLf & "Certificate No", width:=60, format:="{0:f0}")
            ' The From and To dates use the same day-month-year pattern as Processed Date and are
            ' right-aligned like it.
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.FromDate, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "From Date", width:=90, format:="{0:dd MMM yyyy}")
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.ToDate, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "To Date", width:=90, format:="{0:dd MMM yyyy}")
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.CompositeStartDate, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Storage" & vbCrLf & "From Date", width:=90, format:="{0:dd MMM yyyy}")
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.CompositeEndDate, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Storage" & vbCrLf & "End Date", width:=90, format:="{0:dd MMM yyyy}")
            ' Unlike the order numbers, "n0" adds culture group separators: 1500 days prints as
            ' "1,500" in an English culture.
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.NoOfDays, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Storage" & vbCrLf & "No of Days", width:=60, format:="{0:n0}")
            ' The StockLocationName field is shown under the caption "Last Pallet". The caption
            ' and field name differ, so search by field when changing it.
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.StockLocationName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Last Pallet", width:=150)
            ' "HH:mm" gives a 24-hour time, so 2:05 PM prints as 14:05. The column is widened to
            ' 140 to hold the extra time part.
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.ProcessedDateTime, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Processed Date/Time", width:=140, format:="{0:dd MMM yyyy HH:mm}")
            grid.AddColumn(ClientInvoiceLine_ExportList.Fields.ClientInvoiceLineStatusName, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Status", width:=150)

            ' The grid is added only after all columns are defined, and it is the only section
            ' this class adds.
            _report.AddSection(grid, SpacerType.Full)
        End Sub


    End Class
End Namespace
