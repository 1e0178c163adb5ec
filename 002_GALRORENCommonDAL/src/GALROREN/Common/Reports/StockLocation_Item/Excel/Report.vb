' Builds a landscape A4 grid listing warehouse stock locations with their item references and
' asset counts. The constructor records the location, type and parent-location filters plus two
' asset flags. It then loads the list at once and throws a CacheItemException if the load fails.
' GenerateReport creates the report over the loaded rows and calls the grid builder, which needs
' _report already assigned for its page type.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.Reporting.Constants
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Reports.StockLocation_Item.Excel
    Public Class Report
        Implements IReport

        Private _report As RalnoRoReport
        Private ReadOnly _locationID As Integer?
        Private ReadOnly _hasAsset As Boolean
        Private ReadOnly _hasNoAsset As Boolean
        Private ReadOnly _stockLocationStockLocationID As Integer?
        Private ReadOnly _stockLocationTypeID As Integer?
        Private ReadOnly _stockLocation_ItemReportListCacheItem As CacheItem

        Public ReadOnly Property DocumentFileName As String = "Warehouse Stock Locations Report" Implements IReport.DocumentFileName

        Public Sub New(ByVal LocationID As Integer?, ByVal HasAsset As Boolean, ByVal HasNoAsset As Boolean, ByVal StockLocationStockLocationID As Integer?, ByVal StockLocationTypeID As Integer?)
            _locationID = LocationID
            _hasAsset = HasAsset
            _hasNoAsset = HasNoAsset
            _stockLocationStockLocationID = StockLocationStockLocationID
            _stockLocationTypeID = StockLocationTypeID

            'Get the data...
            _stockLocation_ItemReportListCacheItem = APSV.DataLayer.StockLocation_ItemReportList.Get(_hasAsset, _hasNoAsset, _locationID, _stockLocationStockLocationID, _stockLocationTypeID)
            If Not _stockLocation_ItemReportListCacheItem.Success Then Throw New GALROREN.Common.Structures.CacheItemException(_stockLocation_ItemReportListCacheItem)
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _stockLocation_ItemReportListCacheItem.Data)

            Call StockLocation_ItemReportListGrid()

            Return _report
        End Function

        Private Sub StockLocation_ItemReportListGrid()
            Dim grid As GridSection = New GridSection(_report.PageType, _stockLocation_ItemReportListCacheItem.Data, AbstractBorderType.All, fontSize:=8)

            ' The first three columns give no width, so AddColumn's own default applies; only the
            ' asset count column sets one.
            Call grid.AddColumn(StockLocation_ItemReportList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, caption:="Stock Location", alignment:=AlignmentH.MiddleLeft)
            Call grid.AddColumn(StockLocation_ItemReportList.Fields.STOCKLOCATIONTYPENAME, caption:="Stock Location Type", alignment:=AlignmentH.MiddleLeft)
            Call grid.AddColumn(StockLocation_ItemReportList.Fields.ITEMSTOCKLOCATIONNAME, caption:="Ref", alignment:=AlignmentH.MiddleLeft)
            ' Counts are formatted with n0, so 2500 appears as "2,500" in an English culture, and
            ' the column is flagged for a SUM summary.
            Call grid.AddColumn(StockLocation_ItemReportList.Fields.ASSETCOUNT, ColumnType.MaskedColumn, caption:="No of" & vbCrLf & "Assets", alignment:=AlignmentH.MiddleRight, format:="{0:n0}", columnSummaryType:=ColumnSummaryType.SUM, width:=120)

            Call _report.AddSection(grid, SpacerType.Full)
        End Sub
    End Class
End Namespace
