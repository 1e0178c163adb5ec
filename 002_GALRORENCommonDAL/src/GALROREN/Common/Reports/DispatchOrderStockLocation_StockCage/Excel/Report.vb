' Builds a one-grid, A4-landscape report of stock cages tied to a dispatch order, for one optional
' dispatch order and location. The constructor fetches the list once through the APSV data layer
' and fails at once if the fetch did not succeed. GenerateReport then wraps that data in a new
' RalnoRoReport and adds a single GridSection whose columns follow the order of the AddColumn
' calls. The caller must construct first, then call GenerateReport; the grid step relies on
' _report already being set.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.DispatchOrderStockLocation_StockCage.Excel
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Replaced by a fresh instance on every GenerateReport call, so repeated calls never share
        ''' a section list.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _dispatchOrderID As Integer?
        Private ReadOnly _locationID As Integer?
        Private ReadOnly _hasCurrentDispatchOrderAsset As Boolean
        ''' <summary>
        ''' Filled once in the constructor and read by both GenerateReport and the grid builder, so
        ''' every generated report shows the same rows.
        ''' </summary>
        Private ReadOnly _dispatchOrderStockLocation_StockCageListCacheItem As CacheItem

        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
        Public Sub New(documentFileName As String, DispatchOrderID As Integer?, LocationID As Integer?, HasCurrentDispatchOrderAsset As Boolean)
            ' The file name is stored exactly as passed; any default is the caller's job.
            Me._DocumentFileName = documentFileName
            _dispatchOrderID = DispatchOrderID
            _locationID = LocationID
            _hasCurrentDispatchOrderAsset = HasCurrentDispatchOrderAsset

            ' The argument order differs from the constructor's: dispatch order, the asset flag,
            ' then location. Keep this order if the data-layer call changes.
            _dispatchOrderStockLocation_StockCageListCacheItem = GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.Get(_dispatchOrderID, _hasCurrentDispatchOrderAsset, _locationID)

            ' Throwing here means a constructed Report always holds a successful cache item, which
            ' is why GenerateReport reads Data without checking again.
            If Not _dispatchOrderStockLocation_StockCageListCacheItem.Success Then Throw New CacheItemException(_dispatchOrderStockLocation_StockCageListCacheItem, False, False)
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _dispatchOrderStockLocation_StockCageListCacheItem.Data)

            ' Must follow the assignment above, since the grid reads _report.PageType and adds its
            ' section to _report.
            DispatchOrderStockLocation_StockCageListGrid()

            Return _report

        End Function

        Private Sub DispatchOrderStockLocation_StockCageListGrid()
            Dim table As New RalnoRo.Reporting.Sections.GridSection(_report.PageType,
                                                                        _dispatchOrderStockLocation_StockCageListCacheItem.Data,
                                                                        AbstractBorderType.OuterAndHorizontal, False, 8, False, , False)
            ' Columns appear left to right in call order; text columns are 150 wide and the
            ' numeric and checkbox columns are 60.
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList.Fields.STOCKCAGESTOCKLOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Stock Cage", "", , 150)
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList.Fields.LOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Location", "", , 150)
            ' vbCrLf splits the header over two lines so it fits the narrower layout.
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Stock" & vbCrLf & "Location", "", , 150)
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Handling" & vbCrLf & "Unit", "", , 150)
            ' "{0:n0}" shows whole numbers with group separators, so 1234 becomes "1,234" under an
            ' English culture. This column has no summary.
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList.Fields.STOCKCAGELAYERCOUNT, ColumnType.MaskedColumn, , AlignmentH.MiddleRight, "No of Layers", , , 60, , , "{0:n0}")
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList.Fields.ISWHOLESTOCKCAGE, ColumnType.CheckboxColumn, , AlignmentH.MiddleCenter, "Whole" & vbCrLf & "Stock Cage?", "", , 60)
            ' Passing ColumnSummaryType.Sum sums this column; the next three asset columns and the
            ' picked column do the same.
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList.Fields.CURRENTDISPATCHORDERASSETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of Asset(s)" & vbCrLf & "On Order", , , 60, , , "{0:n0}")
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList.Fields.ANOTHERDISPATCHORDERASSETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of Asset(s)" & vbCrLf & "On Another Order", , , 60, , , "{0:n0}")
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList.Fields.NODISPATCHORDERASSETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of Asset(s)" & vbCrLf & "For Re-Sort", , , 60, , , "{0:n0}")
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "Total" & vbCrLf & "Asset(s)", , , 60, , , "{0:n0}")
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList.Fields.PICKEDMOVEMENTCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of Asset(s)" & vbCrLf & "Picked", , , 60, , , "{0:n0}")

            ' The grid is only added after all its columns are defined.
            _report.AddSection(table)

        End Sub

    End Class
End Namespace
