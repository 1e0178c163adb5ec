' Builds a landscape A4 grid report of stock locations, filtered by location, name, active flag
' and a range for the last stocktake date. The constructor loads the rows through the data layer
' and throws a CacheItemException if the load failed, so GenerateReport only runs over loaded
' data. GenerateReport creates the report first and then adds a single grid built from the same
' rows. The grid builder relies on that order because it reads the report's page type.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections

Namespace Global.GALROREN.Common.Reports.StockLocation_StockLocation.Excel

Public Class Report : Implements IReport

    Private _report As RalnoRoReport

    ''' <summary>
    ''' These filter values are kept from the constructor and are used only in the single data call
    ''' made there.
    ''' </summary>
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _stockLocationName As String
    Private ReadOnly _lastStocktakeDateFrom As Date?
    Private ReadOnly _lastStocktakeDateTo As Date?
    Private ReadOnly _isActive As Boolean

    Private ReadOnly _stockLocation_StockLocationListCacheItem As CacheItem

    Public Sub New(ByVal LocationID As Integer?, ByVal StockLocationName As String, ByVal LastStocktakeDateFrom As Date?, ByVal LastStocktakeDateTo As Date?, ByVal IsActive As Boolean)

        _locationID = LocationID
        _stockLocationName = StockLocationName
        _lastStocktakeDateFrom = LastStocktakeDateFrom
        _lastStocktakeDateTo = LastStocktakeDateTo
        _isActive = IsActive

        ' The data call takes its arguments in a different order from the constructor. The active
        ' flag comes first, and a fixed False sits between the name and the date range.
        _stockLocation_StockLocationListCacheItem = Helpers.APSV.DataLayer.StockLocation_StockLocationList.Get(_isActive, _locationID, _stockLocationName, False, _lastStocktakeDateFrom, _lastStocktakeDateTo)
        If Not _stockLocation_StockLocationListCacheItem.Success Then Throw New CacheItemException(_stockLocation_StockLocationListCacheItem)

    End Sub


    Public ReadOnly Property DocumentFileName As String = "Stock Locations Report" Implements IReport.DocumentFileName

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

        _report = New RalnoRoReport(PageTypes.A4_Landscape, _stockLocation_StockLocationListCacheItem.Data)

        StockLocation_StockLocationListGrid()

        Return _report

    End Function


    Private Sub StockLocation_StockLocationListGrid()

        Dim grid As New GridSection(_report.PageType, _stockLocation_StockLocationListCacheItem.Data, AbstractBorderType.All)

        grid.AddColumn(StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Stock Location", , , 350)
        ' Boolean fields use centred checkbox columns instead of True or False text.
        grid.AddColumn(StockLocation_StockLocationList.Fields.ISACTIVE, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Active?", , , 90)
        grid.AddColumn(StockLocation_StockLocationList.Fields.ISEXCLUDEFROMSTORAGEINVOICING, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Exclude From" & vbCrLf & "Storage Invoicing?", , , 100)
        ' The "{0:n0}" format prints a whole number with group separators, so 1234 days shows as
        ' "1,234" under an English culture.
        grid.AddColumn(StockLocation_StockLocationList.Fields.DAYSSINCELASTSTOCKTAKE, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Days Since" & vbCrLf & "Last Stocktake", , , 90, , , "{0:n0}")
        ' The date sits in a text column but is formatted with "{0:dd MMM yyyy}", which gives a
        ' two-digit day, an abbreviated month name and a four-digit year.
        grid.AddColumn(StockLocation_StockLocationList.Fields.LASTSTOCKTAKEDATE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Last Stocktake" & vbCrLf & "Date", , , 120, , , "{0:dd MMM yyyy}")

        _report.AddSection(grid, SpacerType.Line)

    End Sub

End Class

End Namespace
