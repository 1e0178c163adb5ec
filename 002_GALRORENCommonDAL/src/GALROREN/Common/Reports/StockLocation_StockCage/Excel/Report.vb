' Builds a landscape A4 grid report listing stock cages that match a set of filter values. The
' constructor stores the filters and fetches the matching rows through the data-layer helper
' straight away. It throws if the returned cache item reports failure, so only an instance with a
' successful fetch exists. GenerateReport then wraps that data in a new report and calls
' StockLocation_StockCageListGrid, which adds one grid section with the columns. The grid reads
' and extends the report object, so it depends on GenerateReport having created it first.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Reports
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.DAL.Silos
Imports StockLocation_StockCageListDAL = GALROREN.Common.DAL.Silos.StockLocation_StockCageList

Namespace Global.GALROREN.Common.Reports.StockLocation_StockCage.Excel

  ''' <summary>
  ''' Report source for IReport consumers: construction does the data fetch, and GenerateReport only
  ''' lays out the already-fetched data.
  ''' </summary>
  Public Class Report
    Implements IReport

    ''' <summary>
    ''' Stays Nothing until GenerateReport runs, and each call replaces it with a fresh report, so a
    ''' second call does not add a second grid to the earlier report.
    ''' </summary>
    Private _report As RalnoRoReport

    ''' <summary>
    ''' The filter values are set only in the constructor and are used solely as arguments to the
    ''' data-layer Get call, whose argument order differs from this declaration order.
    ''' </summary>
    Private ReadOnly _filterStockLocationStatusID As Integer?
    Private ReadOnly _stockLocationName As String
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _stockLocationStockLocationID As Integer?
    Private ReadOnly _handlingUnitStockLocationName As String
    Private ReadOnly _isInternal As Boolean
    Private ReadOnly _consignmentClientID As Integer?
    Private ReadOnly _stockCageOwnerClientID As Integer?
    Private ReadOnly _stockCageReturnReasonID As Integer?
    Private ReadOnly _assetTypeID As Integer?
    Private ReadOnly _stockCageServiceContractID As Integer?
    Private ReadOnly _isStockCageForeignAsset As Boolean
    Private ReadOnly _isStockCageRepatriation As Boolean
    Private ReadOnly _stockCageAssetModelID As Integer?
    Private ReadOnly _stockCageModelGroupID As Integer?
    Private ReadOnly _stockCageAssetStatusID As Integer?
    Private ReadOnly _stockCageFailureCategoryID As Integer?
    ''' <summary>
    ''' Date and DateTime are the same type in Visual Basic, so this field and the audit range
    ''' fields below hold identical kinds of value.
    ''' </summary>
    Private ReadOnly _addedDate As DateTime?
    Private ReadOnly _lastNonAssetAuditStocktakeDateFrom As Date?
    Private ReadOnly _lastNonAssetAuditStocktakeDateTo As Date?
    Private ReadOnly _lastAssetAuditStocktakeDateFrom As Date?
    Private ReadOnly _lastAssetAuditStocktakeDateTo As Date?
    Private ReadOnly _isActive As Boolean

    ''' <summary>
    ''' Shared by GenerateReport, which uses its Data as the report's source, and by the grid
    ''' method, which binds columns to the same Data.
    ''' </summary>
    Private ReadOnly _stockLocation_StockCageListCacheItem As DAL.Framework.CacheItem

    ''' <summary>
    ''' Fixed name, so the output file name does not change with the filters applied.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Stock Cages Report" Implements IReport.DocumentFileName


    ''' <summary>
    ''' A new filter needs a parameter here, a field above and a matching argument in the Get call.
    ''' That argument must follow Get's own parameter order, not the order used here.
    ''' </summary>
    Public Sub New(FilterStockLocationStatusID As Integer?, StockLocationName As String, LocationID As Integer?, StockLocationStockLocationID As Integer?,
                   HandlingUnitStockLocationName As String, IsInternal As Boolean, ConsignmentClientID As Integer?, StockCageOwnerClientID As Integer?,
                   StockCageReturnReasonID As Integer?, AssetTypeID As Integer?, StockCageServiceContractID As Integer?, IsStockCageForeignAsset As Boolean,
                   IsStockCageRepatriation As Boolean, StockCageAssetModelID As Integer?, StockCageModelGroupID As Integer?, StockCageAssetStatusID As Integer?,
                   StockCageFailureCategoryID As Integer?, AddedDate As DateTime?, LastNonAssetAuditStocktakeDateFrom As Date?, LastNonAssetAuditStocktakeDateTo As Date?,
                   LastAssetAuditStocktakeDateFrom As Date?, LastAssetAuditStocktakeDateTo As Date?, IsActive As Boolean)

      _filterStockLocationStatusID = FilterStockLocationStatusID
      _stockLocationName = StockLocationName
      _locationID = LocationID
      _stockLocationStockLocationID = StockLocationStockLocationID
      _handlingUnitStockLocationName = HandlingUnitStockLocationName
      _isInternal = IsInternal
      _consignmentClientID = ConsignmentClientID
      _stockCageOwnerClientID = StockCageOwnerClientID
      _stockCageReturnReasonID = StockCageReturnReasonID
      _assetTypeID = AssetTypeID
      _stockCageServiceContractID = StockCageServiceContractID
      _isStockCageForeignAsset = IsStockCageForeignAsset
      _isStockCageRepatriation = IsStockCageRepatriation
      _stockCageAssetModelID = StockCageAssetModelID
      _stockCageModelGroupID = StockCageModelGroupID
      _stockCageAssetStatusID = StockCageAssetStatusID
      _stockCageFailureCategoryID = StockCageFailureCategoryID
      _addedDate = AddedDate
      _lastNonAssetAuditStocktakeDateFrom = LastNonAssetAuditStocktakeDateFrom
      _lastNonAssetAuditStocktakeDateTo = LastNonAssetAuditStocktakeDateTo
      _lastAssetAuditStocktakeDateFrom = LastAssetAuditStocktakeDateFrom
      _lastAssetAuditStocktakeDateTo = LastAssetAuditStocktakeDateTo
      _isActive = IsActive

      ' Arguments are positional and many share the type Integer?, so swapping two of them still
      ' compiles and silently filters on the wrong value. The fetch costs happen at construction,
      ' not at report generation.
      _stockLocation_StockCageListCacheItem = Helpers.APSV.DataLayer.StockLocation_StockCageList.Get(_isActive, _locationID, _stockLocationName, _stockCageAssetModelID, _stockCageAssetStatusID, _stockCageServiceContractID, _addedDate, _stockCageFailureCategoryID, _stockCageModelGroupID, _consignmentClientID, _handlingUnitStockLocationName, _stockLocationStockLocationID, _filterStockLocationStatusID, _assetTypeID, _lastAssetAuditStocktakeDateFrom, _lastAssetAuditStocktakeDateTo, _lastNonAssetAuditStocktakeDateFrom, _lastNonAssetAuditStocktakeDateTo, _stockCageOwnerClientID, _stockCageReturnReasonID, _isInternal, _isStockCageForeignAsset, _isStockCageRepatriation)
      ' The exception carries the whole cache item, so callers get the failure details without the
      ' report ever reaching GenerateReport.
      If Not _stockLocation_StockCageListCacheItem.Success Then
        Throw New GALROREN.Common.Structures.CacheItemException(_stockLocation_StockCageListCacheItem)
      End If

    End Sub


    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
      ' The page type set here is read back by the grid through _report.PageType, so the page size
      ' and orientation are chosen in one place.
      _report = New RalnoRoReport(PageTypes.A4_Landscape, _stockLocation_StockCageListCacheItem.Data)
      ' Must come after the report is created, because the grid reads _report.PageType and adds
      ' itself to _report; with _report still Nothing this would throw a NullReferenceException.
      StockLocation_StockCageListGrid()
      Return _report
    End Function

    Private Sub StockLocation_StockCageListGrid()

      ' aggregateLeftHandSideText supplies the "Total" label for the summary row that the summed
      ' asset-count column produces.
      Dim _gridSection As New GridSection(_report.PageType, _stockLocation_StockCageListCacheItem.Data, AbstractBorderType.HorizontalLines, False,
                                          8, False, aggregateLeftHandSideText:="Total")


      ' Each column binds a field constant from the DAL alias to a header, alignment and width.
      ' The 22 columns added here have widths totalling 2940.
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.STOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Stock Cage Ref", width:=140)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.LOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Location", width:=120)
      ' vbCrLf breaks the header over two lines, so a wide caption fits a narrow column.
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Stock" & vbCrLf & "Location", width:=140)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Handling" & vbCrLf & "Unit", width:=140)
      ' The format "{0:n0}" shows whole numbers with group separators and no decimals, for example
      ' 1234 as "1,234". Layer counts get no summary.
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.LAYERCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "No of" & vbCrLf & "Layers", width:=60, format:="{0:n0}")
      ' This is the only column with a Sum summary, so the total row shows the summed asset count
      ' beside the "Total" label.
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.ASSETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleCenter, "No of" & vbCrLf & "Assets", width:=60, format:="{0:n0}")
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.WORKFLOWTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Work Flow", width:=120)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Consignment" & vbCrLf & "Client", width:=200)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.STOCKCAGEOWNERCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Owner", width:=200)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.STOCKCAGERETURNREASONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Return" & vbCrLf & "Reason", width:=200)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.STOCKCAGEASSETTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset" & vbCrLf & "Type", width:=120)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.STOCKCAGEASSETSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset" &
                             vbCrLf & "Status", width:=180)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.STOCKCAGESERVICECONTRACTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Service" & vbCrLf & "Contract", width:=200)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.STOCKCAGEASSETMODELNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Model", width:=140)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.STOCKCAGEMODELGROUPNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Model" & vbCrLf & "Group", width:=140)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.STOCKCAGEFAILURECATEGORYNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Critical" & vbCrLf & "Failure Category", width:=160)
      ' The asset-audit field gets the "Last Asset Audit" header, and the next column maps the
      ' non-asset field to the "Last Stocktake" header; keep the pairing when renaming.
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.DAYSSINCELASTASSETAUDITSTOCKTAKE, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Days Since" & vbCrLf & "Last Asset Audit", width:=90, format:="{0:n0}")
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.DAYSSINCELASTNONASSETAUDITSTOCKTAKE, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Days Since" & vbCrLf & "Last Stocktake", width:=90, format:="{0:n0}")
      ' Dates go through a TextColumn with the pattern "dd MMM yyyy": two-digit day, abbreviated
      ' month name, four-digit year. They are right-aligned like the numeric columns.
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.LASTASSETAUDITSTOCKTAKEDATE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Last" & vbCrLf & "Asset Audit Date", width:=120, format:="{0:dd MMM yyyy}")
      ' Same date pattern as the asset audit column, bound to the non-asset stocktake date and
      ' shown under the "Stocktake Date" header.
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.LASTNONASSETAUDITSTOCKTAKEDATE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Last" & vbCrLf & "Stocktake Date", width:=100, format:="{0:dd MMM yyyy}")
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.ADDEDTEXT, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Created By", width:=120)
      _gridSection.AddColumn(StockLocation_StockCageListDAL.Fields.STOCKLOCATIONSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Status", width:=100)

      ' The section is added only after all columns are defined, so the report receives the
      ' finished grid.
      _report.AddSection(_gridSection)
    End Sub


  End Class


End Namespace
