' Builds a one-grid, A4-landscape list of stock cages needed for picking, filtered by optional
' location, priority, stock location, handling-unit name and stock-cage name. The constructor
' fixes the document name, loads the filtered list through the APSV data layer, and throws at once
' if that load fails. GenerateReport creates a new RalnoRoReport over the loaded data and adds one
' GridSection whose columns follow the order of the AddColumn calls. Construction must come before
' GenerateReport, and the grid step needs _report to be set first.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.DispatchOrderStockLocation_StockCageFull.Excel
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Re-created on each GenerateReport call, so each call returns an independent report
        ''' object.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _locationID As Integer?
        Private ReadOnly _dispatchOrderPriorityID As Integer?
        Private ReadOnly _stockLocationStockLocationID As Integer?
        Private ReadOnly _handlingUnitStockLocationName As String
        Private ReadOnly _stockCageStockLocationName As String
        ''' <summary>
        ''' Loaded once at construction; every report generated from this instance shows the same
        ''' rows.
        ''' </summary>
        Private ReadOnly _dispatchOrderStockLocation_StockCageFullListCacheItem As CacheItem

        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
        Public Sub New(LocationID As Integer?, DispatchOrderPriorityID As Integer?, StockLocationStockLocationID As Integer?,
                       HandlingUnitStockLocationName As String, StockCageStockLocationName As String)
            ' Unlike its filters, the document name is fixed and cannot be supplied by the caller.
            _DocumentFileName = "Stock Cages Req for Pick Report"
            _locationID = LocationID
            _dispatchOrderPriorityID = DispatchOrderPriorityID
            _stockLocationStockLocationID = StockLocationStockLocationID
            _handlingUnitStockLocationName = HandlingUnitStockLocationName
            _stockCageStockLocationName = StockCageStockLocationName
            ' The data-layer parameters are ordered differently from the constructor's: handling
            ' unit, location, stock cage, priority, then stock location. A swap between the two
            ' Integer? IDs would still compile.
            _dispatchOrderStockLocation_StockCageFullListCacheItem = GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.Get(_handlingUnitStockLocationName, _locationID, _stockCageStockLocationName, _dispatchOrderPriorityID, _stockLocationStockLocationID)

            ' Failing here means GenerateReport can use Data without a success check.
            If Not _dispatchOrderStockLocation_StockCageFullListCacheItem.Success Then Throw New CacheItemException(_dispatchOrderStockLocation_StockCageFullListCacheItem, False, False)
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _dispatchOrderStockLocation_StockCageFullListCacheItem.Data)

            ' Must follow the assignment above, since the grid reads _report.PageType and adds
            ' itself to _report.
            DispatchOrderStockLocation_StockCageFullListGrid()

            Return _report

        End Function

        Private Sub DispatchOrderStockLocation_StockCageFullListGrid()
            Dim table As New RalnoRo.Reporting.Sections.GridSection(_report.PageType,
                                                                        _dispatchOrderStockLocation_StockCageFullListCacheItem.Data,
                                                                        AbstractBorderType.OuterAndHorizontal, False, 8, False, , False)
            ' Column order on the page is the order of these calls; the text columns are 150 wide.
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageFullList.Fields.LOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Location", "", , 150)
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageFullList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Stock Location", "", , 150)

            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageFullList.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Handling Unit", "", , 150)
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageFullList.Fields.STOCKCAGESTOCKLOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Stock Cage", "", , 150)
            ' The count columns use "{0:n0}" to give whole numbers with group separators. No
            ' column in this grid passes a summary type.
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageFullList.Fields.DISPATCHORDERCOUNT, ColumnType.MaskedColumn, , AlignmentH.MiddleRight, "No of" & vbCrLf & "Dispatch Orders", , , 60, , , "{0:n0}")
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageFullList.Fields.ALLDISPATCHORDERASSETCOUNT, ColumnType.MaskedColumn, , AlignmentH.MiddleRight, "No of Assets" & vbCrLf & "on Dispatch Orders", , , 60, , , "{0:n0}")
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageFullList.Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, , AlignmentH.MiddleRight, "No of Assets", , , 60, , , "{0:n0}")
            ' This column is a text column but still gets a format string. The pattern gives a
            ' two-digit day, an abbreviated month name and a four-digit year.
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageFullList.Fields.AVAILABLETOPROCESSDATE, ColumnType.TextColumn, , AlignmentH.MiddleCenter, "Available to" & vbCrLf & "Pick Date", "", , 90, , , "{0:dd MMM yyyy}")
            table.AddColumn(GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageFullList.Fields.PRIORITYNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Pick" & vbCrLf & "Priority", "", , 90)

            ' Added only after every column is defined.
            _report.AddSection(table)

        End Sub

    End Class
End Namespace
