' Builds a landscape A4 grid report of the assets held in stock cages, filtered by a stock layer
' location and a stock cage location. The constructor fetches the rows through the data layer and
' throws a CacheItemException if that fetch did not succeed, so GenerateReport only works from
' data that has already loaded. GenerateReport creates the report over those rows and then calls
' the grid builder. The grid builder needs the report to exist first because it reads the report's
' page type.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections

Namespace Global.GALROREN.Common.Reports.StockLocation_StockCageAsset.Excel

Public Class Report : Implements IReport

    ''' <summary>
    ''' Set by GenerateReport and read by Asset_StockCageListGrid. It stays Nothing until
    ''' GenerateReport runs, so the grid builder must not be called before it.
    ''' </summary>
    Private _report As RalnoRoReport

    Private ReadOnly _stockLayerStockLocationID As Integer?
    Private ReadOnly _stockCageStockLocationID As Integer?
    ''' <summary>
    ''' Holds the result of the single data fetch made in the constructor. Every call to
    ''' GenerateReport reuses its Data rather than querying again.
    ''' </summary>
    Private ReadOnly _asset_StockCageListCacheItem As CacheItem

    Public Sub New(ByVal StockLayerStockLocationID As Integer?, ByVal StockCageStockLocationID As Integer?)

        _stockLayerStockLocationID = StockLayerStockLocationID
        _stockCageStockLocationID = StockCageStockLocationID
        
        _asset_StockCageListCacheItem = Helpers.APSV.DataLayer.Asset_StockCageList.Get(_stockLayerStockLocationID, _stockCageStockLocationID)
        ' Throwing here means no report object exists with an unsuccessful cache item, so later
        ' code reads Data without checking Success.
        If Not _asset_StockCageListCacheItem.Success Then Throw New CacheItemException(_asset_StockCageListCacheItem)
        
    End Sub


    Public ReadOnly Property DocumentFileName As String = "Stock Cage Assets Report" Implements IReport.DocumentFileName

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

        ' A new report is made on each call and replaces any earlier one in _report, so repeated
        ' calls each produce a fresh document over the same rows.
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _asset_StockCageListCacheItem.Data)

        Asset_StockCageListGrid()

        Return _report

    End Function


    Private Sub Asset_StockCageListGrid()

        ' The grid is bound to the same Data the report was created with and takes the report's
        ' page type for its layout.
        Dim grid As New GridSection(_report.PageType, _asset_StockCageListCacheItem.Data, AbstractBorderType.All)

        ' Columns are added in display order. The skipped arguments keep their defaults, and the
        ' number given in the eighth position is the column width, which runs from 90 to 300 here.
        grid.AddColumn(Asset_StockCageList.Fields.STOCKLAYERSTOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Layer", , , 90)
        grid.AddColumn(Asset_StockCageList.Fields.ASSETSERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Serial No", , , 120)
        grid.AddColumn(Asset_StockCageList.Fields.SERVICECONTRACTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Service Contract", , , 160)
        grid.AddColumn(Asset_StockCageList.Fields.ASSETMATCHTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Check In Status", , , 160)
        grid.AddColumn(Asset_StockCageList.Fields.ASSETSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset Status", , , 200)
        grid.AddColumn(Asset_StockCageList.Fields.CRITICALFAILURECATEGORYNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Critical Failure Category", , , 160)
        grid.AddColumn(Asset_StockCageList.Fields.CRITICALFAILSERVICEITEMSHORTNOTES, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Critical Failure Notes", , , 300)
        ' A vbCrLf inside a header splits the caption over two lines, here with "Owner" above "(or
        ' Suggested)".
        grid.AddColumn(Asset_StockCageList.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Owner" & vbCrLf & "(or Suggested)", , , 200)
        grid.AddColumn(Asset_StockCageList.Fields.ASSETTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset Type", , , 140)
        grid.AddColumn(Asset_StockCageList.Fields.ASSETMODELNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Model", , , 160)
        grid.AddColumn(Asset_StockCageList.Fields.MODELGROUPNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Model" & vbCrLf & "Group", , , 120)
        grid.AddColumn(Asset_StockCageList.Fields.MANUFACTURERNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Manufacturer", , , 160)
        grid.AddColumn(Asset_StockCageList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Consignment" & vbCrLf & "Client", , , 200)
        ' Order numbers use the "{0:f0}" format, which is fixed-point with no decimals, so 1234
        ' shows as "1234" with no group separator.
        grid.AddColumn(Asset_StockCageList.Fields.SALESORDERNO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Consignment" & vbCrLf & "Order No", , , 90, , , "{0:f0}")
        grid.AddColumn(Asset_StockCageList.Fields.DISPATCHORDERNO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Dispatch" & vbCrLf & "Order No", , , 90, , , "{0:f0}")

        _report.AddSection(grid, SpacerType.Line)

    End Sub

End Class

End Namespace
