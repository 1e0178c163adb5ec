' Builds a landscape A4 summary grid of stock locations, showing counts of handling units, stock
' cages, pallets and assets. The rows are filtered by location and by two asset flags. The
' constructor loads the rows through the data layer and throws a CacheItemException if the load
' failed. GenerateReport then creates the report over those rows before adding the grid, which
' reads the report's page type.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections

Namespace Global.GALROREN.Common.Reports.StockLocation_Summary.Excel

Public Class Report : Implements IReport

    Private _report As RalnoRoReport

    Private ReadOnly _locationID As Integer?
    ''' <summary>
    ''' Both flags are passed unchanged, together with _locationID, to the single data call in the
    ''' constructor.
    ''' </summary>
    Private ReadOnly _hasAsset As Boolean
    Private ReadOnly _hasNoAsset As Boolean

    Private ReadOnly _stockLocation_SummaryCacheItem As CacheItem

    Public Sub New(ByVal LocationID As Integer?, ByVal HasAsset As Boolean, ByVal HasNoAsset As Boolean)

        _locationID = LocationID
        _hasAsset = HasAsset
        _hasNoAsset = HasNoAsset

        _stockLocation_SummaryCacheItem = Helpers.APSV.DataLayer.StockLocation_Summary.Get(_locationID, _hasAsset, _hasNoAsset)
        If Not _stockLocation_SummaryCacheItem.Success Then Throw New CacheItemException(_stockLocation_SummaryCacheItem)

    End Sub


    Public ReadOnly Property DocumentFileName As String = "Warehouse Stock Location Summary Report" Implements IReport.DocumentFileName

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

        ' A new report replaces any earlier one on each call, and it is built over the rows loaded
        ' once in the constructor.
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _stockLocation_SummaryCacheItem.Data)

        StockLocation_SummaryGrid()

        Return _report

    End Function


    Private Sub StockLocation_SummaryGrid()

        Dim grid As New GridSection(_report.PageType, _stockLocation_SummaryCacheItem.Data, AbstractBorderType.All)

        ' The DAL.Silos qualification is needed because inside this namespace a bare
        ' StockLocation_Summary resolves to the enclosing
        ' GALROREN.Common.Reports.StockLocation_Summary namespace. This first column gives no
        ' width, so it takes the grid's default.
        grid.AddColumn(DAL.Silos.StockLocation_Summary.Fields.STOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Stock Location")
        ' Each count column asks for a Sum summary, so the grid totals it across all rows. The
        ' "{0:n0}" format shows counts with group separators and no decimals, such as 1,234.
        grid.AddColumn(DAL.Silos.StockLocation_Summary.Fields.HANDLINGUNITCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of" & vbCrLf & "Handling Units", , , 120, , , "{0:n0}")
        grid.AddColumn(DAL.Silos.StockLocation_Summary.Fields.STOCKCAGENOHANDLINGUNITCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of" & vbCrLf & "Stock Cages Not in HU", , , 120, , , "{0:n0}")
        grid.AddColumn(DAL.Silos.StockLocation_Summary.Fields.DISPATCHPALLETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of" & vbCrLf & "Dispatch Pallets", , , 120, , , "{0:n0}")
        grid.AddColumn(DAL.Silos.StockLocation_Summary.Fields.DELIVERYPALLETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of" & vbCrLf & "Delivery Pallets", , , 120, , , "{0:n0}")
        grid.AddColumn(DAL.Silos.StockLocation_Summary.Fields.ASSETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of" & vbCrLf & "Assets", , , 120, , , "{0:n0}")

        _report.AddSection(grid, SpacerType.Line)

    End Sub

End Class

End Namespace
