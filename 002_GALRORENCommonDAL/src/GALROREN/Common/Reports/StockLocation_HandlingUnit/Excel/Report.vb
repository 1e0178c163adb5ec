' Produces a landscape A4 grid of handling units filtered by name, location, parent stock
' location, internal flag, consignment client and active state. The constructor copies all six
' filters into read-only fields and fetches the list straight away. An unsuccessful result throws
' a CacheItemException, so the data is loaded before GenerateReport is ever called. GenerateReport
' creates the report over that data and hands off to the grid builder, which needs _report already
' set because it reads its page type. The grid has nine columns, two of them summed counts and two
' checkbox flags.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces

Namespace Global.GALROREN.Common.Reports.StockLocation_HandlingUnit.Excel
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Set by GenerateReport; Nothing before the first call.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _stockLocationName As String
        Private ReadOnly _locationID As Integer?
        Private ReadOnly _parentStockLocationID As Integer?
        Private ReadOnly _isInternal As Boolean
        Private ReadOnly _consignmentClientID As Integer?
        Private ReadOnly _isActive As Boolean
        Private ReadOnly _stockLocation_HandlingUnitListCacheItem As CacheItem

        Public ReadOnly Property DocumentFileName As String = "Handling Units Report" Implements IReport.DocumentFileName

        Public Sub New(ByVal StockLocationName As String,
                       ByVal LocationID As Integer?,
                       ByVal ParentStockLocationID As Integer?,
                       ByVal IsInternal As Boolean,
                       ByVal ConsignmentClientID As Integer?,
                       ByVal IsActive As Boolean)

            _stockLocationName = StockLocationName
            _locationID = LocationID
            _parentStockLocationID = ParentStockLocationID
            _isInternal = IsInternal
            _consignmentClientID = ConsignmentClientID
            _isActive = IsActive
            'Get the data...
            _stockLocation_HandlingUnitListCacheItem = APSV.DataLayer.StockLocation_HandlingUnitList.Get(_isActive,
                                                                                                         _locationID,
                                                                                                         _parentStockLocationID,
                                                                                                         _stockLocationName,
                                                                                                         _consignmentClientID,
                                                                                                         _isInternal,
                                                                                                         False)
            If Not _stockLocation_HandlingUnitListCacheItem.Success Then Throw New GALROREN.Common.Structures.CacheItemException(_stockLocation_HandlingUnitListCacheItem)
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' Each call replaces _report with a fresh report over the same cached rows.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _stockLocation_HandlingUnitListCacheItem.Data)

            Call StockLocation_HandlingUnitListGrid()

            Return _report
        End Function

        Private Sub StockLocation_HandlingUnitListGrid()
            Dim grid As GridSection = New GridSection(_report.PageType, _stockLocation_HandlingUnitListCacheItem.Data, AbstractBorderType.All, fontSize:=8)
            Call grid.AddColumn(StockLocation_HandlingUnitList.Fields.STOCKLOCATIONNAME, caption:="Handling Unit Ref", alignment:=AlignmentH.MiddleLeft, width:=140)
            Call grid.AddColumn(StockLocation_HandlingUnitList.Fields.LOCATIONNAME, caption:="Location", alignment:=AlignmentH.MiddleLeft, width:=120)
            Call grid.AddColumn(StockLocation_HandlingUnitList.Fields.PARENTSTOCKLOCATIONNAME, caption:="Stock" & vbCrLf & "Location", alignment:=AlignmentH.MiddleLeft, width:=140)
            ' The format string is a .NET composite format where n0 means digit grouping with no
            ' decimals, so a count of 1234 shows as "1,234" under an English culture; the column
            ' is also flagged for a SUM summary, so rows of 3 and 5 would total 8.
            Call grid.AddColumn(StockLocation_HandlingUnitList.Fields.STOCKCAGECOUNT, ColumnType.MaskedColumn, caption:="No of" & vbCrLf & "Stock Cages", alignment:=AlignmentH.MiddleRight, width:=60, format:="{0:n0}", columnSummaryType:=ColumnSummaryType.SUM)
            Call grid.AddColumn(StockLocation_HandlingUnitList.Fields.ASSETCOUNT, ColumnType.MaskedColumn, caption:="No of" & vbCrLf & "Assets", alignment:=AlignmentH.MiddleRight, width:=60, format:="{0:n0}", columnSummaryType:=ColumnSummaryType.SUM)
            ' The Boolean active and internal flags use ColumnType.CheckboxColumn instead of text,
            ' centred in 60-wide cells.
            Call grid.AddColumn(StockLocation_HandlingUnitList.Fields.ISACTIVE, ColumnType.CheckboxColumn, caption:="Active?", alignment:=AlignmentH.MiddleCenter, width:=60)
            Call grid.AddColumn(StockLocation_HandlingUnitList.Fields.ISINTERNAL, ColumnType.CheckboxColumn, caption:="Internal" & vbCrLf & "Use Only?", alignment:=AlignmentH.MiddleCenter, width:=60)
            Call grid.AddColumn(StockLocation_HandlingUnitList.Fields.CONSIGNMENTCLIENTNAME, caption:="Consignment" & vbCrLf & "Client", alignment:=AlignmentH.MiddleLeft, width:=200)
            Call grid.AddColumn(StockLocation_HandlingUnitList.Fields.ADDEDTEXT, caption:="Created By", alignment:=AlignmentH.MiddleLeft, width:=120)
            Call _report.AddSection(grid, SpacerType.Full)
        End Sub

    End Class
End Namespace
