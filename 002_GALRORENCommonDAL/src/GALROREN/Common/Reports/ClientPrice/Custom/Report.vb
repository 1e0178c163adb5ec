' Builds an A4 landscape client price report: a small header block naming the client and the as-at
' date, followed by a nine-column price grid. The constructor stores the filters, runs the
' ClientPrice_List data call and throws on a failed cache item. It then builds DocumentFileName
' from the first data row's client name and the from date. GenerateReport wraps the cached table
' in a new RalnoRoReport held in _report. ClientPrice_ListGridSection then adds the header and the
' grid to that report, in that order.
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

Namespace Global.GALROREN.Common.Reports.ClientPrice.Custom
Public Class Report
    Implements Interfaces.IReport

#Region "Declarations Section"
    Private _report As Rendering.RalnoRoReport ' stores the report object

    ' report fields
    Private ReadOnly _reportTitle As String
    ''' <summary>
    ''' Used only by the header list column; the grid passes its own literal 8, so changing this
    ''' value does not resize the grid.
    ''' </summary>
    Private ReadOnly _fontSize As Integer = 8

    Private ReadOnly _fromDate As Nullable(Of Date)
    Private ReadOnly _clientID As Nullable(Of Integer)
    Private ReadOnly _invoiceLineTypeID As Nullable(Of Integer)
    Private ReadOnly _assetTypeID As Nullable(Of Integer)
    Private ReadOnly _smartMeterGroupID As Nullable(Of Integer)
    Private ReadOnly _hazardGroupID As Nullable(Of Integer)
    Private ReadOnly _assetModelID As Nullable(Of Integer)
    ''' <summary>
    ''' Both flags are forwarded to the data call unchanged; this class never combines or checks
    ''' them.
    ''' </summary>
    Private ReadOnly _HasClientPriceItem As Boolean
    Private ReadOnly _HasNoClientPriceItem As Boolean

    Private ReadOnly _clientPrice_ListCacheItem As CacheItem
    ''' <summary>
    ''' Has no initialiser; the constructor assigns it once the data has loaded.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String Implements Interfaces.IReport.DocumentFileName

#End Region ' Declarations Section

#Region "Constructor"

    Public Sub New(ByVal FromDate As Nullable(Of Date),
                   ByVal ClientID As Nullable(Of Integer),
                   ByVal InvoiceLineTypeID As Nullable(Of Integer),
                   ByVal AssetTypeID As Nullable(Of Integer),
                   ByVal SmartMeterGroupID As Nullable(Of Integer),
                   ByVal HazardGroupID As Nullable(Of Integer),
                   ByVal AssetModelID As Nullable(Of Integer),
                   ByVal HasClientPriceItem As Boolean,
                   ByVal HasNoClientPriceItem As Boolean
                  )

        ' assign fields
        _fromDate = FromDate
        ' The data call takes these in another order (asset model first, from date and flags
        ' last), so match the positions by name when editing either side.
        _clientID = ClientID
        _invoiceLineTypeID = InvoiceLineTypeID
        _assetTypeID = AssetTypeID
        _smartMeterGroupID = SmartMeterGroupID
        _hazardGroupID = HazardGroupID
        _assetModelID = AssetModelID
        _HasClientPriceItem = HasClientPriceItem
        _HasNoClientPriceItem = HasNoClientPriceItem

        ' run stored procedure to load relevant data and store in cache
        _clientPrice_ListCacheItem = DataLayer.ClientPrice_List.Get(
            _assetModelID,
            _assetTypeID,
            _clientID,
            _hazardGroupID,
            _invoiceLineTypeID,
            _smartMeterGroupID,
            _fromDate,
            _HasClientPriceItem,
            _HasNoClientPriceItem
        )

        ' Throwing here also keeps the file-name code below from reading a failed result.
        If Not _clientPrice_ListCacheItem.Success Then
            'bubble cache exceptions up
            Throw New CacheItemException(_clientPrice_ListCacheItem, False, False)
        End If

        ' setup document filename
        _reportTitle = "Client Prices"
        ' Rows(0) needs at least one returned row, otherwise the indexer throws and so does the
        ' constructor; if rows span several clients, only the first row's name is used. The parts
        ' are joined as title, client name and the from date as day/month/year, separated by " -
        ' ".
        DocumentFileName = String.Format("{0} - {1} - {2}", _reportTitle, DataRowExtensions.Field(Of String)(_clientPrice_ListCacheItem.Data.Rows(0), ClientPrice_List.Fields.CLIENTNAME), String.Format("{0:dd/MM/yyyy}", _fromDate))

    End Sub

#End Region ' Constructor

#Region "Report Output"
    ''' <summary>
    ''' Each call creates a new report over the cached table and replaces _report; the query is not
    ''' run again.
    ''' </summary>
    Public Function GenerateReport() As Rendering.RalnoRoReport Implements Interfaces.IReport.GenerateReport
        _report = New Rendering.RalnoRoReport(PageTypes.A4_Landscape, _clientPrice_ListCacheItem.Data)

        ' Add Sections
        ClientPrice_ListGridSection()

        Return _report
    End Function
#End Region

#Region "Sections"

    ''' <summary>
    ''' Needs _report set first, since both sections take its PageType; the header list is added
    ''' before the grid so that it prints above it.
    ''' </summary>
    Private Sub ClientPrice_ListGridSection()

        ' header details
        Dim sectionList As New Sections.ListSection(_report.PageType)

        ' create columns
        Dim lsPCol1 As Sections.ListSectionColumn = sectionList.NewColumn(dataWidth:=130, fontSize:=_fontSize)

        ' create items for column 1
        lsPCol1.AddItem("Client:", staticText:=DataRowExtensions.Field(Of String)(_clientPrice_ListCacheItem.Data.Rows(0), ClientPrice_List.Fields.CLIENTNAME))
        ' Uses the same day/month/year format as the file name, so the header and the file name
        ' show the same date.
        lsPCol1.AddItem("Prices as At Date:", staticText:=String.Format("{0:dd/MM/yyyy}", _fromDate))

        ' add section
        _report.AddSection(sectionList, SpacerType.None)

        ' A grid over the full cached table, with font size 8, no borders, no repeated header row
        ' and no group colours.
        Dim Section1 As New Sections.GridSection(
            _report.PageType,
            _clientPrice_ListCacheItem.Data,
            AbstractBorderType.None,
            borderWhenGrouped:=False,
            fontsize:=8,
            repeatHeaderRowEachPage:=False,
            itemLimit:=Nothing,
            groupByTotals:=False,
            useGroupBackColours:=False,
            aggregateLeftHandSideText:="Total")

        With Section1
            .AddColumn(ClientPrice_List.Fields.INVOICELINETYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Invoice Line Type", width:=150)
            .AddColumn(ClientPrice_List.Fields.CLIENTPRICEREF, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Client Price Ref", width:=120)
            .AddColumn(ClientPrice_List.Fields.ASSETTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset Type", width:=90)
            .AddColumn(ClientPrice_List.Fields.SMARTMETERGROUPNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Smart Metering" & vbNewLine & "Group", width:=90)
            .AddColumn(ClientPrice_List.Fields.HAZARDGROUPNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Hazard Group", width:=90)
            .AddColumn(ClientPrice_List.Fields.ASSETMODELNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset Model", width:=150)
            ' c2 shows the culture's currency with two decimals, so 12.5 shows as 12.50 with the
            ' currency symbol.
            .AddColumn(ClientPrice_List.Fields.CLIENTPRICE, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Price", width:=90, format:="{0:c2}")
            ' p2 multiplies by 100 and adds the percent sign, so a stored 0.125 shows as 12.50 %
            ' and a stored 12.5 would show as 1,250.00 %.
            .AddColumn(ClientPrice_List.Fields.MARKUPPERCENT, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Markup (%)", width:=90, format:="{0:p2}")
            ' The only column given no width, so its size is left to GridSection's default.
            .AddColumn(ClientPrice_List.Fields.INVOICEPRICEBASISNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Pricing Description")
        End With

        _report.AddSection(Section1, SpacerType.None)

    End Sub

#End Region ' Sections

End Class
End Namespace
