' Builds an A4 landscape grid report of client statements and invoices. The constructor stores
' every filter and runs the ClientInvoice_List data call straight away. It throws if the cache
' item reports failure, so a Report object only exists once its data has loaded. GenerateReport
' then wraps that cached table in a new RalnoRoReport, kept in the shared _report field.
' ClientInvoice_ListGrid reads the page type from that field and adds a single fourteen-column
' grid. The output file name is a fixed title, whatever filters were used.
Option Explicit On
Option Strict On
Option Infer On

Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants

Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.ClientInvoice.Excel
Public Class Report
    Implements Interfaces.IReport

#Region "Declarations Section"
    ''' <summary>
    ''' Set only by GenerateReport; the section method reads its PageType, so that method must run
    ''' after this field is assigned.
    ''' </summary>
    Private _report As Rendering.RalnoRoReport ' stores the report object

    ' report fields
    Private ReadOnly _invoiceRef As String

    Private ReadOnly _clientID As Nullable(Of Integer)
    Private ReadOnly _invoiceTypeID As Nullable(Of Integer)
    Private ReadOnly _clientInvoiceGroupTypeID As Nullable(Of Integer)
    Private ReadOnly _salesOrderID As Nullable(Of Integer)
    Private ReadOnly _clientInvoiceGroupID As Nullable(Of Integer)
    Private ReadOnly _filterInvoiceStatusID As Nullable(Of Integer)

    Private ReadOnly _statementDateFrom As Nullable(Of Date)
    Private ReadOnly _statementDateTo As Nullable(Of Date)
    Private ReadOnly _invoiceDateFrom As Nullable(Of Date)
    Private ReadOnly _invoiceDateTo As Nullable(Of Date)

    ''' <summary>
    ''' Result of the data call made in the constructor; its Data table feeds both the report object
    ''' and the grid section.
    ''' </summary>
    Private ReadOnly _clientInvoice_ListCacheItem As CacheItem
    ''' <summary>
    ''' Fixed text: no filter value or row data goes into the file name, unlike the price report,
    ''' which builds its name from its data.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Client Statements/Invoices Report" Implements Interfaces.IReport.DocumentFileName

#End Region ' Declarations Section

#Region "Constructor"

    ''' <summary>
    ''' Values are stored as given and passed on without checks; a Nothing filter is forwarded to
    ''' the data call as Nothing.
    ''' </summary>
    Public Sub New(ByVal InvoiceRef As String,
                   ByVal ClientID As Nullable(Of Integer),
                   ByVal InvoiceTypeID As Nullable(Of Integer),
                   ByVal ClientInvoiceGroupTypeID As Nullable(Of Integer),
                   ByVal SalesOrderID As Nullable(Of Integer),
                   ByVal ClientInvoiceGroupID As Nullable(Of Integer),
                   ByVal FilterInvoiceStatusID As Nullable(Of Integer),
                   ByVal StatementDateFrom As Nullable(Of Date),
                   ByVal StatementDateTo As Nullable(Of Date),
                   ByVal InvoiceDateFrom As Nullable(Of Date),
                   ByVal InvoiceDateTo As Nullable(Of Date)
                  )

        ' assign fields
        _invoiceRef = InvoiceRef
        _clientID = ClientID
        _invoiceTypeID = InvoiceTypeID
        _clientInvoiceGroupTypeID = ClientInvoiceGroupTypeID
        _salesOrderID = SalesOrderID
        _clientInvoiceGroupID = ClientInvoiceGroupID
        _filterInvoiceStatusID = FilterInvoiceStatusID

        ' The Get call below takes its arguments in a different order from this constructor
        ' (invoice dates first, invoice reference near the end), so keep the positions matched if
        ' either signature changes.
        _statementDateFrom = StatementDateFrom
        _statementDateTo = StatementDateTo
        _invoiceDateFrom = InvoiceDateFrom
        _invoiceDateTo = InvoiceDateTo

        ' run stored procedure to load relevant data and store in cache
        _clientInvoice_ListCacheItem = DataLayer.ClientInvoice_List.Get(
            _invoiceDateFrom,
            _invoiceDateTo,
            _statementDateFrom,
            _statementDateTo,
            _clientID,
            _clientInvoiceGroupID,
            _clientInvoiceGroupTypeID,
            _invoiceTypeID,
            _salesOrderID,
            _invoiceRef,
            _filterInvoiceStatusID
        )

        ' Failure is raised from the constructor itself, so callers never receive an instance
        ' whose cache item lacks data.
        If Not _clientInvoice_ListCacheItem.Success Then
            'bubble cache exceptions up
            Throw New CacheItemException(_clientInvoice_ListCacheItem, False, False)
        End If

    End Sub

#End Region ' Constructor

#Region "Report Output"
    ''' <summary>
    ''' Each call builds a new RalnoRoReport over the same cached table and replaces _report, so
    ''' repeated calls do not rerun the data query.
    ''' </summary>
    Public Function GenerateReport() As Rendering.RalnoRoReport Implements Interfaces.IReport.GenerateReport
        _report = New Rendering.RalnoRoReport(PageTypes.A4_Landscape, _clientInvoice_ListCacheItem.Data)

        ' Add Sections
        ClientInvoice_ListGrid()

        Return _report
    End Function
#End Region

#Region "Sections"

    ''' <summary>
    ''' Adds the report's only section: one grid over the whole cached table with font size 8, no
    ''' borders, no repeated header row and no group colours.
    ''' </summary>
    Private Sub ClientInvoice_ListGrid()

        Dim Section1 As New Sections.GridSection(
            _report.PageType,
            _clientInvoice_ListCacheItem.Data,
            AbstractBorderType.None,
            borderWhenGrouped:=False,
            fontsize:=8,
            repeatHeaderRowEachPage:=False,
            itemLimit:=Nothing,
            groupByTotals:=False,
            useGroupBackColours:=False,
            aggregateLeftHandSideText:="Total")

        ' Columns appear left to right in the order they are added here, and none of them requests
        ' a summary.
        With Section1
            .AddColumn(ClientInvoice_List.Fields.INVOICEREF, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Ref", width:=90)
            ' f0 prints numbers with no decimals, so 3 shows as 3 and 2.6 as 3; vbNewLine splits
            ' the header across two lines.
            .AddColumn(ClientInvoice_List.Fields.STATEMENTVERSIONNO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Version" & vbNewLine & "No", format:="{0:f0}", width:=60)
            ' The dates are text columns formatted as day, short month name and four-digit year,
            ' with the month names taken from the current culture.
            .AddColumn(ClientInvoice_List.Fields.STATEMENTDATE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Statement" & vbNewLine & "Date", width:=90, format:="{0:dd MMM yyyy}")
            .AddColumn(ClientInvoice_List.Fields.INVOICEDATE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Invoice" & vbNewLine & "Date", width:=90, format:="{0:dd MMM yyyy}")

            .AddColumn(ClientInvoice_List.Fields.CLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Client", width:=150)
            .AddColumn(ClientInvoice_List.Fields.INVOICETYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Type", width:=90)
            .AddColumn(ClientInvoice_List.Fields.INVOICEFREQUENCYNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Frequency", width:=90)
            .AddColumn(ClientInvoice_List.Fields.FROMDATE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Period" & vbNewLine & "From Date", width:=90, format:="{0:dd MMM yyyy}")
            .AddColumn(ClientInvoice_List.Fields.TODATE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Period" & vbNewLine & "To Date", width:=90, format:="{0:dd MMM yyyy}")

            ' c2 gives the current culture's currency with two decimals, so 1234.5 shows as
            ' 1,234.50 with the currency symbol.
            .AddColumn(ClientInvoice_List.Fields.TOTALPRICEEXCVAT, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Total Exc VAT", width:=100, format:="{0:c2}")
            .AddColumn(ClientInvoice_List.Fields.CLIENTINVOICEGROUPTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Invoice" & vbNewLine & "Requirement", width:=90)
            .AddColumn(ClientInvoice_List.Fields.CLIENTINVOICEGROUPNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Client" & vbNewLine & "Invoice Group", width:=90)
            ' The header reads Consignment Order No, but the field shown is SALESORDERNO; f0 again
            ' drops the decimals.
            .AddColumn(ClientInvoice_List.Fields.SALESORDERNO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Consignment" & vbNewLine & "Order No", width:=60, format:="{0:f0}")
            .AddColumn(ClientInvoice_List.Fields.INVOICESTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Status", width:=150)
        End With

        ' The grid becomes part of the returned report only once it is added here.
        _report.AddSection(Section1, SpacerType.None)

    End Sub

#End Region ' Sections

End Class
End Namespace
