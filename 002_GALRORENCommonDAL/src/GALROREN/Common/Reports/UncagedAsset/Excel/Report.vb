' Builds an A4 landscape tabular report over assets returned by one data-layer query that is
' filtered by up to fourteen optional values. The constructor stores the filters, runs the query
' once and throws if it fails, so any instance that exists already holds usable data.
' GenerateReport wraps that cached data in a new report and then calls the private grid builder.
' The grid builder defines nineteen text columns on the same data and attaches the grid as the
' report's only section.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enumerations

Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting
Imports GALROREN.Common.Reports


Namespace Global.GALROREN.Common.Reports.UncagedAsset.Excel


   ''' <summary>
   ''' The class never filters or reshapes rows itself: the filter values only reach the data-layer
   ''' Get call, and the class renders whatever that call returns.
   ''' </summary>
   Public Class Report
      Implements RalnoRo.Reporting.Interfaces.IReport

      ''' <summary>
      ''' Nothing until GenerateReport assigns it. The grid builder reads its PageType and adds its
      ''' section to it, so the grid builder must only run after that assignment.
      ''' </summary>
      Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

      ''' <summary>
      ''' Each nullable filter field is written once in the constructor and then read only by the
      ''' data-layer Get call. Nothing else in the class uses them, and none is validated or
      ''' range-checked here, so a date-from later than date-to is passed through unchanged.
      ''' </summary>
      Private ReadOnly _lastProcessedDateFrom As System.Nullable(Of Date)
      Private ReadOnly _lastProcessedDateTo As System.Nullable(Of Date)
      Private ReadOnly _lastProcessedByUID As System.Nullable(Of Integer)
      Private ReadOnly _locationID As System.Nullable(Of Integer)
      Private ReadOnly _assetTypeID As System.Nullable(Of Integer)
      Private ReadOnly _assetModelID As System.Nullable(Of Integer)
      Private ReadOnly _consignmentClientID As System.Nullable(Of Integer)
      Private ReadOnly _ownerClientID As System.Nullable(Of Integer)
      Private ReadOnly _serviceContractID As System.Nullable(Of Integer)
      Private ReadOnly _workflowTypeID As System.Nullable(Of Integer)
      Private ReadOnly _modelGroupID As System.Nullable(Of Integer)
      Private ReadOnly _filterAssetStatusID As System.Nullable(Of Integer)
      Private ReadOnly _returnReasonID As System.Nullable(Of Integer)
      ''' <summary>
      ''' The only filter typed as String, so it may be Nothing or empty instead of an empty
      ''' Nullable. It is forwarded to the query exactly as given, with no trimming or case change.
      ''' </summary>
      Private ReadOnly _assetSerialNo As String
      ''' <summary>
      ''' Result of the constructor's query. Its Data object is shared by both the report and its
      ''' grid, and its Success flag is checked once so later code never works on a failed fetch.
      ''' </summary>
      Private ReadOnly _asset_MissingStockLocationIDCacheItem As CacheItem

      ''' <summary>
      ''' The auto-property initializer gives every instance the same file name whatever filters
      ''' were chosen, unlike the other reports in this document, which take the name as a
      ''' constructor argument.
      ''' </summary>
      Public ReadOnly Property DocumentFileName As String = "Uncaged Assets Report" Implements IReport.DocumentFileName

      ''' <summary>
      ''' All data access happens here rather than in GenerateReport. Constructing the object can
      ''' therefore be slow or throw, while GenerateReport makes no query of its own and can be
      ''' called repeatedly over the same rows.
      ''' </summary>
      Public Sub New(ByVal LastProcessedDateFrom As System.Nullable(Of Date),
                     ByVal LastProcessedDateTo As System.Nullable(Of Date),
                     ByVal LastProcessedByUID As System.Nullable(Of Integer),
                     ByVal LocationID As System.Nullable(Of Integer),
                     ByVal AssetTypeID As System.Nullable(Of Integer),
                     ByVal AssetModelID As System.Nullable(Of Integer),
                     ByVal ConsignmentClientID As System.Nullable(Of Integer),
                     ByVal OwnerClientID As System.Nullable(Of Integer),
                     ByVal ServiceContractID As System.Nullable(Of Integer),
                     ByVal WorkflowTypeID As System.Nullable(Of Integer),
                     ByVal ModelGroupID As System.Nullable(Of Integer),
                     ByVal FilterAssetStatusID As System.Nullable(Of Integer),
                     ByVal ReturnReasonID As System.Nullable(Of Integer),
                     ByVal AssetSerialNo As String)
         ' The fields are assigned before the query because the Get call below reads the fields,
         ' not the constructor parameters.
         _lastProcessedDateFrom = LastProcessedDateFrom
         _lastProcessedDateTo = LastProcessedDateTo
         _lastProcessedByUID = LastProcessedByUID
         _locationID = LocationID
         _assetTypeID = AssetTypeID
         _assetModelID = AssetModelID
         _consignmentClientID = ConsignmentClientID
         _ownerClientID = OwnerClientID
         _serviceContractID = ServiceContractID
         _workflowTypeID = WorkflowTypeID
         _modelGroupID = ModelGroupID
         _filterAssetStatusID = FilterAssetStatusID
         _returnReasonID = ReturnReasonID
         ' The Get call below takes its arguments in its own order: model, serial, type,
         ' consignment client, owner client, processed-by user, date from, date to, location,
         ' model group, service contract, status, return reason, workflow. This order differs from
         ' the constructor's. Most arguments are Nullable(Of Integer), so swapping two would still
         ' compile and silently filter on the wrong value; keep this order matched to the data
         ' layer when editing.
         _assetSerialNo = AssetSerialNo

         ' Get the report data
         _asset_MissingStockLocationIDCacheItem = Helpers.APSV.DataLayer.Asset_MissingStockLocationID.Get(_assetModelID,
                                                                                                          _assetSerialNo,
                                                                                                          _assetTypeID,
                                                                                                          _consignmentClientID,
                                                                                                          _ownerClientID,
                                                                                                          _lastProcessedByUID,
                                                                                                          _lastProcessedDateFrom,
                                                                                                          _lastProcessedDateTo,
                                                                                                          _locationID,
                                                                                                          _modelGroupID,
                                                                                                          _serviceContractID,
                                                                                                          _filterAssetStatusID,
                                                                                                          _returnReasonID,
                                                                                                          _workflowTypeID)
         ' On a failed fetch the cache item itself is wrapped in a CacheItemException and thrown.
         ' The caller gets no Report instance, so GenerateReport can read Data without checking
         ' Success again.
         If Not _asset_MissingStockLocationIDCacheItem.Success Then Throw New Structures.CacheItemException(_asset_MissingStockLocationIDCacheItem, False, False)

      End Sub

      ''' <summary>
      ''' Each call creates a fresh RalnoRoReport that replaces _report. Two calls give two
      ''' independent reports over the same cached Data, each with exactly one grid section.
      ''' </summary>
      Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements IReport.GenerateReport


         ' This assignment must precede the grid builder, which reads _report.PageType and adds
         ' its section to _report. Moving the builder call above it would fail on a Nothing
         ' report.
         _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _asset_MissingStockLocationIDCacheItem.Data)

         ' Add the Sections to the report
         Asset_MissingStockLocationIDGrid()

         ' Return the report
         Return _report

      End Function


      ''' <summary>
      ''' Each AddColumn call binds one field constant of the Asset_MissingStockLocationID silo to a
      ''' column type, a summary type, an alignment, a header, a number and an optional format
      ''' string. The order of these calls is the only place in this class where column sequence is
      ''' set. Several headers differ from their field names: ASSETMATCHTYPENAME is headed "Check In
      ''' Status", WEIGHBRIDGETICKETNAME "Receipt Ref No", COMPOSITEDELIVERYDATE "Arrival Date", and
      ''' LASTPROCESSEDUSERINITIALS "Last Processed By". Search by field constant, not by header
      ''' text.
      ''' </summary>
      Private Sub Asset_MissingStockLocationIDGrid()
         ' The grid takes the report's page type so both share A4 landscape, and it reads the same
         ' Data rows the report was built on. Every column below uses ColumnType.TextColumn with
         ' ColumnSummaryType.None, so no column requests a numeric summary. Headers joined with
         ' vbCrLf, such as "Service" & vbCrLf & "Contract", split over two lines. The two date
         ' columns are right-aligned and use .NET composite formats: "dd MMM yyyy" gives a
         ' two-digit day, an abbreviated month name and a four-digit year. "HH:mm" adds a 24-hour
         ' time, so a quarter past three in the afternoon shows as 15:15.
         Dim _asset_MissingStockLocationIDGrid As New GridSection(_report.PageType, _asset_MissingStockLocationIDCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.None, False, 8, False, Nothing, False, False,
                                                            "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

         ' ASSETSERIALNO
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.ASSETSERIALNO,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Serial No", "",
                                                  Nothing, 120, Nothing, Nothing, Nothing)

         ' LOCATIONNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.LOCATIONNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Location", "",
                                                  Nothing, 90, Nothing, Nothing, Nothing)

         ' SERVICECONTRACTNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.SERVICECONTRACTNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Service" & vbCrLf & "Contract", "",
                                                  Nothing, 200, Nothing, Nothing, Nothing)

         ' ASSETMATCHTYPENAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.ASSETMATCHTYPENAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Check In" & vbCrLf & "Status", "",
                                                  Nothing, 120, Nothing, Nothing, Nothing)

         ' ASSETSTATUSNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.ASSETSTATUSNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Asset Status", "",
                                                  Nothing, 200, Nothing, Nothing, Nothing)

         ' WORKFLOWTYPENAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.WORKFLOWTYPENAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Workflow", "",
                                                  Nothing, 120, Nothing, Nothing, Nothing)

         ' RETURNREASONNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.RETURNREASONNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Return Reason", "",
                                                  Nothing, 160, Nothing, Nothing, Nothing)

         ' CONSIGNMENTCLIENTNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.CONSIGNMENTCLIENTNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Consignment" & vbCrLf & "Client", "",
                                                  Nothing, 160, Nothing, Nothing, Nothing)

         ' WEIGHBRIDGETICKETNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.WEIGHBRIDGETICKETNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Receipt" & vbCrLf & "Ref No", "",
                                                  Nothing, 80, Nothing, Nothing, Nothing)

         ' COMPOSITEDELIVERYDATE
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.COMPOSITEDELIVERYDATE,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleRight,
                                                  "Arrival Date", "",
                                                  Nothing, 80, Nothing, Nothing, "{0:dd MMM yyyy}")

         ' OWNERCLIENTNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.OWNERCLIENTNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Owner", "",
                                                  Nothing, 160, Nothing, Nothing, Nothing)

         ' ASSETTYPENAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.ASSETTYPENAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Asset Type", "",
                                                  Nothing, 120, Nothing, Nothing, Nothing)

         ' ASSETMODELNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.ASSETMODELNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Model", "",
                                                  Nothing, 120, Nothing, Nothing, Nothing)

         ' MODELGROUPNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.MODELGROUPNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Model" & vbCrLf & "Group", "",
                                                  Nothing, 120, Nothing, Nothing, Nothing)

         ' MANUFACTURERNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.MANUFACTURERNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Manufacturer", "",
                                                  Nothing, 160, Nothing, Nothing, Nothing)

         ' BADGECLIENTNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.BADGECLIENTNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Badge", "",
                                                  Nothing, 160, Nothing, Nothing, Nothing)

         ' LABELCLIENTNAME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.LABELCLIENTNAME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Label", "",
                                                  Nothing, 160, Nothing, Nothing, Nothing)

         ' LASTPROCESSEDUSERINITIALS
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.LASTPROCESSEDUSERINITIALS,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Last Processed" & vbCrLf & "By", "",
                                                  Nothing, 90, Nothing, Nothing, Nothing)

         ' LASTPROCESSEDDATETIME
         _asset_MissingStockLocationIDGrid.AddColumn(GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields.LASTPROCESSEDDATETIME,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleRight,
                                                  "Last Processed" & vbCrLf & "Date/Time", "",
                                                  Nothing, 120, Nothing, Nothing, "{0:dd MMM yyyy HH:mm}")

         ' The grid is attached only after every column is defined. It is passed with the short
         ' spacer type and becomes the single section that GenerateReport's report contains.
         _report.AddSection(_asset_MissingStockLocationIDGrid, RalnoRo.Reporting.Constants.SpacerType.Short)

      End Sub


   End Class

End Namespace
