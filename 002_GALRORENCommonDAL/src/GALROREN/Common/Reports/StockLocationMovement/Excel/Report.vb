' Builds a landscape A4 grid report of stock location movements for one stocktake. The constructor
' stores the two filter IDs and fetches the movement list through the data layer right away. If
' the fetch does not succeed it throws a CacheItemException, so any instance that finishes
' construction holds a successful cache item. GenerateReport then wraps that item's data in a new
' RalnoRoReport and calls the grid builder. The grid builder reads the report's page type and adds
' one bordered grid section with ten fixed columns.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Reports.StockLocationMovement.Excel

    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Assigned only in GenerateReport and Nothing until then, which is why the grid builder
        ''' must be called from inside GenerateReport and not before it.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _stocktakeStockLocationID As Integer?
        Private ReadOnly _stocktakeID As Integer?
        ''' <summary>
        ''' Filled once in the constructor; both the report and its grid section are built from its
        ''' Data, so they share the same rows.
        ''' </summary>
        Private ReadOnly _stockLocationMovement_StocktakeListCacheItem As CacheItem

        Public ReadOnly Property DocumentFileName As String = "Stock Location Movements Report" Implements IReport.DocumentFileName

        Public Sub New(ByVal StocktakeStockLocationID As Integer?, ByVal StocktakeID As Integer?)
            _stocktakeStockLocationID = StocktakeStockLocationID
            _stocktakeID = StocktakeID

            'Get the data...
            _stockLocationMovement_StocktakeListCacheItem = APSV.DataLayer.StockLocationMovement_StocktakeList.Get(_stocktakeID, _stocktakeStockLocationID)
            If Not _stockLocationMovement_StocktakeListCacheItem.Success Then Throw New GALROREN.Common.Structures.CacheItemException(_stockLocationMovement_StocktakeListCacheItem)
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' Each call replaces any earlier report with a new one, so repeated calls rebuild from
            ' the same cached data instead of adding sections to the old report.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _stockLocationMovement_StocktakeListCacheItem.Data)

            Call StockLocationMovement_StocktakeListGrid()

            Return _report
        End Function

        Private Sub StockLocationMovement_StocktakeListGrid()
            Dim grid As GridSection = New GridSection(_report.PageType, _stockLocationMovement_StocktakeListCacheItem.Data, AbstractBorderType.All, fontSize:=8)

            Call grid.AddColumn(StockLocationMovement_StocktakeList.Fields.MOVEMENTTYPENAME, caption:="Movement Type", alignment:=AlignmentH.MiddleLeft, width:=90)
            Call grid.AddColumn(StockLocationMovement_StocktakeList.Fields.ITEMSTOCKLOCATIONNAME, caption:="Stock Item", alignment:=AlignmentH.MiddleLeft, width:=150)
            ' The vbCrLf splits the heading over two lines, with "From" above "Location".
            Call grid.AddColumn(StockLocationMovement_StocktakeList.Fields.FROMLOCATIONNAME, caption:="From" & vbCrLf & "Location", alignment:=AlignmentH.MiddleLeft, width:=150)
            Call grid.AddColumn(StockLocationMovement_StocktakeList.Fields.FROMSTOCKLOCATIONSTOCKLOCATIONNAME, caption:="From" & vbCrLf & "Stock Location", alignment:=AlignmentH.MiddleLeft, width:=150)
            Call grid.AddColumn(StockLocationMovement_StocktakeList.Fields.FROMHANDLINGUNITSTOCKLOCATIONNAME, caption:="From" & vbCrLf & "Handling Unit", alignment:=AlignmentH.MiddleLeft, width:=150)
            Call grid.AddColumn(StockLocationMovement_StocktakeList.Fields.TOLOCATIONNAME, caption:="To" & vbCrLf & "Location", alignment:=AlignmentH.MiddleLeft, width:=150)
            Call grid.AddColumn(StockLocationMovement_StocktakeList.Fields.TOSTOCKLOCATIONSTOCKLOCATIONNAME, caption:="To" & vbCrLf & "Stock Location", alignment:=AlignmentH.MiddleLeft, width:=150)
            Call grid.AddColumn(StockLocationMovement_StocktakeList.Fields.TOHANDLINGUNITSTOCKLOCATIONNAME, caption:="To" & vbCrLf & "Handling Unit", alignment:=AlignmentH.MiddleLeft, width:=150)
            Call grid.AddColumn(StockLocationMovement_StocktakeList.Fields.ADDEDTEXT, caption:="Movement By", alignment:=AlignmentH.MiddleLeft, width:=150)
            Call grid.AddColumn(StockLocationMovement_StocktakeList.Fields.STOCKTAKEITEMSTATUSNAME, caption:="Status", alignment:=AlignmentH.MiddleLeft, width:=150)

            Call _report.AddSection(grid, SpacerType.Full)
        End Sub

    End Class

End Namespace
