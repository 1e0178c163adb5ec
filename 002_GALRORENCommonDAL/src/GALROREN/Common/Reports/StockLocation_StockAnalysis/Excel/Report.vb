' Builds an A4 landscape grid report of stock-location stock analysis rows. The constructor takes
' the filter values, fetches the matching data once through the data layer and throws if that
' fetch fails. GenerateReport then wraps that data in a new report and adds a single grid section
' of fourteen columns. Each GenerateReport call replaces the report object held by the instance.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Reports.StockLocation_StockAnalysis.Excel
  Public Class Report
    Implements IReport
    ''' <summary>
    ''' Set only by GenerateReport; CalcStockLocation_StockAnalysisGrid reads its PageType, so it
    ''' must be called after this is assigned.
    ''' </summary>
    Private _report As RalnoRoReport

    Private ReadOnly _stockLocationName As String
    Private ReadOnly _assetTypeID As Integer?
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _parentStockLocationStockLocationID As Integer?
    Private ReadOnly _consignmentClientID As Integer?
    Private ReadOnly _hasMixedStatus As Boolean
    Private ReadOnly _hasAsset As Boolean
    Private ReadOnly _isAllDestructionApproved As Boolean
    Private ReadOnly _isAllDispatchApproved As Boolean
    ''' <summary>
    ''' Holds the fetched rows; both the report and its grid section read Data from here.
    ''' </summary>
    Private ReadOnly _calcStockLocation_StockAnalysisCacheItem As DAL.Framework.CacheItem

    ''' <summary>
    ''' Auto-property initialiser gives a fixed name regardless of the filters passed in.
    ''' </summary>
    ReadOnly Property DocumentFileName As String = "Stock Analysis Report" Implements IReport.DocumentFileName


    ''' <summary>
    ''' Nullable IDs are passed unchanged to the data layer.
    ''' </summary>
    Sub New(StockLocationName As String, AssetTypeID As Integer?, LocationID As Integer?, ParentStockLocationStockLocationID As Integer?, ConsignmentClientID As Integer?, HasMixedStatus As Boolean, HasAsset As Boolean, IsAllDestructionApproved As Boolean, IsAllDispatchApproved As Boolean)

      _stockLocationName = StockLocationName
      _assetTypeID = AssetTypeID
      _locationID = LocationID
      _parentStockLocationStockLocationID = ParentStockLocationStockLocationID
      _consignmentClientID = ConsignmentClientID
      _hasMixedStatus = HasMixedStatus
      _hasAsset = HasAsset
      _isAllDestructionApproved = IsAllDestructionApproved
      _isAllDispatchApproved = IsAllDispatchApproved
      ' The argument order differs from the constructor's parameter order, so positions must be
      ' matched carefully when the signature changes.
      _calcStockLocation_StockAnalysisCacheItem = Helpers.APSV.DataLayer.CalcStockLocation_StockAnalysis.Get(_consignmentClientID, _hasMixedStatus, _locationID, _parentStockLocationStockLocationID, _stockLocationName, _assetTypeID, _isAllDestructionApproved, _isAllDispatchApproved, _hasAsset)
      ' Failing early here means GenerateReport never sees a cache item without data.
      If Not _calcStockLocation_StockAnalysisCacheItem.Success Then
        Throw New GALROREN.Common.Structures.CacheItemException(_calcStockLocation_StockAnalysisCacheItem)
      End If


    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
      ' The full data set goes to the report as well as to the grid section built next.
      _report = New RalnoRoReport(PageTypes.A4_Landscape, _calcStockLocation_StockAnalysisCacheItem.Data)
        ' Must follow the assignment above, since the grid reads _report.PageType.
        CalcStockLocation_StockAnalysisGrid()
      Return _report
    End Function
    Private Sub CalcStockLocation_StockAnalysisGrid()
      ' Built with the same data as the report and the page type taken from it, so column widths
      ' fit the landscape page.
      Dim gs As New GridSection(_report.PageType, _calcStockLocation_StockAnalysisCacheItem.Data, AbstractBorderType.All, False, 8, False, Nothing, False, False, "Total")
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.STOCKLOCATIONNAME, ColumnType.TextColumn, 0, AlignmentH.MiddleLeft, "Stock Item", "", Nothing, 150)
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.ASSETTYPENAME, ColumnType.TextColumn, 0, AlignmentH.MiddleLeft, "Asset Type", "", Nothing, 150)
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.LOCATIONNAME, ColumnType.TextColumn, 0, AlignmentH.MiddleLeft, "Location", "", Nothing, 150)
      ' vbCrLf splits the header over two lines, which keeps the 150 width enough for a longer
      ' caption.
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.PARENTSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.TextColumn, 0, AlignmentH.MiddleLeft, "Warehouse" & vbCrLf & "Stock Location", "", Nothing, 150)
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextColumn, 0, AlignmentH.MiddleLeft, "Consignment" & vbCrLf & "Client", "", Nothing, 150)
      ' The n0 format shows whole numbers with group separators, for example 1234 as "1,234" in an
      ' English culture.
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.ASSETCOUNT, ColumnType.MaskedColumn, 1, AlignmentH.MiddleRight, "No of Assets", "", Nothing, 60, Nothing, Nothing, "{0:n0}")
      ' The p2 format multiplies by 100, so a stored fraction of 0.255 shows as about 25.50 %. The
      ' underlying value must be a fraction, not a percentage.
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.DESTRUCTIONAPPROVEDPERCENT, ColumnType.MaskedColumn, 0, AlignmentH.MiddleRight, "Destruction" & vbCrLf & "Approved %", "", Nothing, 90, Nothing, Nothing, "{0:p2}")
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.DISPATCHAPPROVEDPERCENT, ColumnType.MaskedColumn, 0, AlignmentH.MiddleRight, "Dispatch" & vbCrLf & "Approved %", "", Nothing, 90, Nothing, Nothing, "{0:p2}")
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.PROCESSINGCOMPLETEPERCENT, ColumnType.MaskedColumn, 0, AlignmentH.MiddleRight, "Processing" & vbCrLf & "Complete %", "", Nothing, 90, Nothing, Nothing, "{0:p2}")
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.OTHERSTATUSPERCENT, ColumnType.MaskedColumn, 0, AlignmentH.MiddleRight, "Other" & vbCrLf & "Status %", "", Nothing, 90, Nothing, Nothing, "{0:p2}")
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.ASSETSTATUSNAME, ColumnType.TextColumn, 0, AlignmentH.MiddleLeft, "Asset Status", "", Nothing, 150)
      ' Shown as a checkbox, not as text, so the field is expected to be boolean.
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.HASMIXEDSTATUS, ColumnType.CheckboxColumn, 0, AlignmentH.MiddleCenter, "Mixed Status?", "", Nothing, 90)
      ' A text column still applies the format, which gives a two-digit day, an abbreviated month
      ' name and a four-digit year.
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.COMPOSITELASTPROCESSEDDATE, ColumnType.TextColumn, 0, AlignmentH.MiddleCenter, "Last Asset" & vbCrLf & "Processed Date", "", Nothing, 120, Nothing, Nothing, "{0:dd MMM yyyy}")
      gs.AddColumn(CalcStockLocation_StockAnalysis.Fields.LASTOPENSTOCKTAKEREF, ColumnType.TextColumn, 0, AlignmentH.MiddleLeft, "On Open" & vbCrLf & "Stocktake Ref", "", Nothing, 150)

      ' This is the report's only section.
      _report.AddSection(gs, SpacerType.Short)

    End Sub

  End Class

End Namespace
