' Builds a one-grid landscape report of dispatch pallets, filtered by location, dispatch order and
' dispatch load. The constructor fetches the pallet list once through the data layer. It throws
' CacheItemException if that fetch does not report Success, so a constructed instance always holds
' successful data. GenerateReport then creates a fresh RalnoRoReport over that data and calls the
' grid builder. The grid builder reads _report, so it must run after GenerateReport has assigned
' it.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Interfaces
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Constants.AlignmentH
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering

Namespace Global.GALROREN.Common.Reports.DispatchOrder_DispatchPallet.Excel
Public Class Report
    Implements IReport

    ''' <summary>
    ''' This is replaced by each GenerateReport call. StockLocation_DispatchPalletListGrid reads its
    ''' PageType, so calling the grid builder before GenerateReport would throw a
    ''' NullReferenceException on Nothing.
    ''' </summary>
    Private _report As RalnoRoReport

    Private ReadOnly _dispatchOrderID As Integer?
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _dispatchLoadID As Integer?
    Private ReadOnly _stockLocation_DispatchPalletListCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    Public Sub New(DispatchOrderID As Integer?, LocationID As Integer?, DispatchLoadID As Integer?)
        DocumentFileName = "Dispatch Pallets Report"

        _dispatchOrderID = DispatchOrderID
        _locationID = LocationID
        _dispatchLoadID = DispatchLoadID

        ' The filters go in as location, order, load, which is not the constructor's parameter
        ' order. The first argument is left as Nothing.
        _stockLocation_DispatchPalletListCacheItem = APSV.DataLayer.StockLocation_DispatchPalletList.Get(Nothing, _locationID, _dispatchOrderID, _dispatchLoadID)
        If Not _stockLocation_DispatchPalletListCacheItem.Success Then
            Throw New CacheItemException(_stockLocation_DispatchPalletListCacheItem)
        End If

    End Sub

    Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
        ' Each call builds a new report object over the same cached data, so repeated calls do not
        ' stack sections onto one report.
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _stockLocation_DispatchPalletListCacheItem.Data)

        StockLocation_DispatchPalletListGrid()

        Return _report
    End Function

    Private Sub StockLocation_DispatchPalletListGrid()

        Dim gsStockLocation_DispatchPalletList = New GridSection(_report.PageType, _stockLocation_DispatchPalletListCacheItem.Data, AbstractBorderType.All)

        ' Each column binds one field of the fetched data, and vbCrLf splits a header over two
        ' lines.
        gsStockLocation_DispatchPalletList.AddColumn(DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHPALLETSTOCKLOCATIONNAME, ColumnType.TextColumn, , MiddleLeft, "Dispatch" + vbCrLf + "Pallet", width:=150)
        gsStockLocation_DispatchPalletList.AddColumn(DAL.Silos.StockLocation_DispatchPalletList.Fields.LOCATIONNAME, ColumnType.TextColumn, , MiddleLeft, "Location", width:=150)
        gsStockLocation_DispatchPalletList.AddColumn(DAL.Silos.StockLocation_DispatchPalletList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.TextColumn, , MiddleLeft, "Stock" + vbCrLf + "Location", width:=150)
        gsStockLocation_DispatchPalletList.AddColumn(DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHLOADNOTEXT, ColumnType.TextColumn, , MiddleLeft, "Dispatch" + vbCrLf + "Load", width:=90)
        ' The {0:n0} mask shows whole numbers with group separators, so 12345 renders as 12,345
        ' under an English culture.
        gsStockLocation_DispatchPalletList.AddColumn(DAL.Silos.StockLocation_DispatchPalletList.Fields.LAYERCOUNT, ColumnType.MaskedColumn, , MiddleRight, "No of" + vbCrLf + "Layers", , , 60, , , "{0:n0}")
        ' This is the only column with a Sum summary, which gives the total asset count across all
        ' listed pallets.
        gsStockLocation_DispatchPalletList.AddColumn(DAL.Silos.StockLocation_DispatchPalletList.Fields.SALESORDERLINE_ISINSTOCKCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, MiddleRight, "No of" + vbCrLf + "Assets", , , 60, , , "{0:n0}")
        gsStockLocation_DispatchPalletList.AddColumn(DAL.Silos.StockLocation_DispatchPalletList.Fields.STOCKLOCATIONSTATUSNAME, ColumnType.TextColumn, , MiddleLeft, "Status", width:=150)
        gsStockLocation_DispatchPalletList.AddColumn(DAL.Silos.StockLocation_DispatchPalletList.Fields.ADDEDTEXT, ColumnType.TextColumn, , MiddleLeft, "Added", width:=90)

        _report.AddSection(gsStockLocation_DispatchPalletList)

    End Sub

End Class
End Namespace
