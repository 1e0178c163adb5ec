' Produces a spreadsheet-style report of the movements recorded for a stocktake, keyed by a
' stocktake and a stock location identifier. The constructor stores both identifiers, loads the
' matching movement list through the data layer cache and throws if that load fails.
' GenerateReport builds the report over the loaded rows first, then adds a single grid describing
' each movement's type, locations, asset, clients, status and who added it.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Resources
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Reports.Movement.Excel

  Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Report - Declarations / Constructor "

    Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

    ''' <summary>
    ''' Both are nullable and are passed through unchanged to the data layer. Nothing here requires
    ''' either to have a value.
    ''' </summary>
    Private ReadOnly _stocktakeStockLocationID As Integer?
    Private ReadOnly _stocktakeID As Integer?
    Private ReadOnly _movement_StocktakeListCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String = "Movements Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

    Public Sub New(StocktakeStockLocationID As Integer?, StocktakeID As Integer?)

      _stocktakeStockLocationID = StocktakeStockLocationID
      _stocktakeID = StocktakeID

      ' The argument order is stocktake then location, which is the reverse of this constructor's
      ' parameters. Keep that order when editing either signature.
      _movement_StocktakeListCacheItem = APSV.DataLayer.Movement_StocktakeList.Get(_stocktakeID, _stocktakeStockLocationID)

      ' Throwing at construction means GenerateReport never runs against a failed load.
      If Not _movement_StocktakeListCacheItem.Success Then
        Throw New Structures.CacheItemException(_movement_StocktakeListCacheItem)
      End If

    End Sub

    Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

      ' Created before the grid so that Movement_StocktakeListGrid can read the page type from it.
      _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _movement_StocktakeListCacheItem.Data)

      Movement_StocktakeListGrid()

      Return _report

    End Function

    Private Sub Movement_StocktakeListGrid()

      Dim grid As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _movement_StocktakeListCacheItem.Data)

      grid.AddColumn(Movement_StocktakeList.Fields.MOVEMENTTYPENAME, , , , "Movement Type", , , 90)
      grid.AddColumn(Movement_StocktakeList.Fields.FROMSTOCKLOCATIONFULLNAME, , , , "From", , , 150)
      grid.AddColumn(Movement_StocktakeList.Fields.TOSTOCKLOCATIONFULLNAME, , , , "To", , , 150)
      grid.AddColumn(Movement_StocktakeList.Fields.ASSETSERIALNO, , , , "Serial No", , , 90)
      ' The "f0" format prints the number with no decimal places, so 1234.0 shows as 1234. Right
      ' alignment matches the numeric value.
      grid.AddColumn(Movement_StocktakeList.Fields.DISPATCHORDERNO, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleRight, "Dispatch Order" & vbCrLf & "No", , , 60, , , "{0:f0}")
      grid.AddColumn(Movement_StocktakeList.Fields.CONSIGNMENTCLIENTNAME, , , , "Consignment" & vbCrLf & "Client", , , 150)
      grid.AddColumn(Movement_StocktakeList.Fields.COMPOSITEOWNERCLIENTNAME, , , , "Owner" & vbCrLf & "(or Suggested)", , , 150)
      grid.AddColumn(Movement_StocktakeList.Fields.SERVICECONTRACTNAME, , , , "Service Contract", , , 150)
      grid.AddColumn(Movement_StocktakeList.Fields.ASSETTYPENAME, , , , "Asset Type", , , 90)
      grid.AddColumn(Movement_StocktakeList.Fields.ASSETMODELNAME, , , , "Model", , , 150)
      grid.AddColumn(Movement_StocktakeList.Fields.MODELGROUPNAME, , , , "Model Group", , , 150)
      grid.AddColumn(Movement_StocktakeList.Fields.STOCKTAKEITEMSTATUSNAME, , , , "Status", , , 120)
      ' The format gives a two-digit day, the abbreviated month name, a four-digit year and
      ' 24-hour time, so an afternoon entry shows an hour such as 14:07.
      grid.AddColumn(Movement_StocktakeList.Fields.ADDEDDATETIME, , , RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, "Added Date/Time", , , 140, , , "{0:dd MMM yyyy HH:mm}")
      grid.AddColumn(Movement_StocktakeList.Fields.ADDEDBYUSERINITALS, , , , "Added By", , , 90)

      ' The grid is the report's only section, so the output is this one table.
      _report.AddSection(grid, RalnoRo.Reporting.Constants.SpacerType.Full)

    End Sub

#End Region

  End Class

End Namespace
