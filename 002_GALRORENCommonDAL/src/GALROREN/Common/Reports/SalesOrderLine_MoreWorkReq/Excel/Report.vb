' Builds a landscape A4 grid report of asset check-in rows, filtered by up to eighteen optional
' criteria. The constructor stores the criteria, fetches the data at once through the data layer,
' and throws if the fetch fails. GenerateReport wraps the fetched data in a new report object and
' then calls the grid builder, which adds one outer-bordered grid section. The grid builder reads
' the report's page type, so it must run after GenerateReport has assigned the report.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common

Namespace Global.GALROREN.Common.Reports.SalesOrderLine_MoreWorkReq.Excel
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Stays Nothing until GenerateReport assigns it, so SalesOrderLine_MoreWorkReqGrid must
        ''' not run before that point.
        ''' </summary>
        Private _report As RalnoRoReport

        ' Report Input Parameters,
        ' And anything else that needs passing between methods

        Private ReadOnly _assetSerialNo As String
        Private ReadOnly _locationID As Integer?
        Private ReadOnly _inStockStockLocationStockLocationID As Integer?
        Private ReadOnly _inStockHandlingUnitStockLocationName As String
        Private ReadOnly _inStockStockLocationName As String
        Private ReadOnly _inStockStockLocationNo As Integer?
        Private ReadOnly _assetTypeID As Integer?
        Private ReadOnly _assetModelID As Integer?
        Private ReadOnly _consignmentClientID As Integer?
        Private ReadOnly _compositeOwnerClientID As Integer?
        Private ReadOnly _serviceContractID As Integer?
        Private ReadOnly _workflowTypeID As Integer?
        Private ReadOnly _modelGroupID As Integer?
        Private ReadOnly _filterAssetMatchTypeID As Integer?
        Private ReadOnly _filterAssetStatusID As Integer?
        Private ReadOnly _returnReasonID As Integer?
        Private ReadOnly _manufacturerID As Integer?
        Private ReadOnly _checkedInDate As Date?


        ' Result from Silo
        Private ReadOnly _salesOrderLine_MoreWorkReqCacheItem As DAL.Framework.CacheItem

        ''' <summary>
        ''' Set once in the constructor to fixed text, so every instance gets the same name whatever
        ''' filters were passed.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

        ''' <summary>
        ''' Fetches the data eagerly, so a failed fetch raises an exception from the constructor
        ''' itself and no instance holds an unsuccessful cache item. Nullable parameters are stored
        ''' and forwarded as given, Nothing included; they are not checked here.
        ''' </summary>
        Public Sub New(AssetSerialNo As String, LocationID As Integer?, InStockStockLocationStockLocationID As Integer?, InStockHandlingUnitStockLocationName As String, InStockStockLocationName As String, InStockStockLocationNo As Integer?, AssetTypeID As Integer?, AssetModelID As Integer?, ConsignmentClientID As Integer?, CompositeOwnerClientID As Integer?, ServiceContractID As Integer?, WorkflowTypeID As Integer?, ModelGroupID As Integer?, FilterAssetMatchTypeID As Integer?, FilterAssetStatusID As Integer?, ReturnReasonID As Integer?, ManufacturerID As Integer?, CheckedInDate As Date?)

            DocumentFileName = "Check In Work Required Report"

            ' Parameters
            _assetSerialNo = AssetSerialNo
            _locationID = LocationID
            _inStockStockLocationStockLocationID = InStockStockLocationStockLocationID
            _inStockHandlingUnitStockLocationName = InStockHandlingUnitStockLocationName
            _inStockStockLocationName = InStockStockLocationName
            _inStockStockLocationNo = InStockStockLocationNo
            _assetTypeID = AssetTypeID
            _assetModelID = AssetModelID
            _consignmentClientID = ConsignmentClientID
            _compositeOwnerClientID = CompositeOwnerClientID
            _serviceContractID = ServiceContractID
            _workflowTypeID = WorkflowTypeID
            _modelGroupID = ModelGroupID
            _filterAssetMatchTypeID = FilterAssetMatchTypeID
            _filterAssetStatusID = FilterAssetStatusID
            _returnReasonID = ReturnReasonID
            _manufacturerID = ManufacturerID
            _checkedInDate = CheckedInDate

            ' Pull Data
            _salesOrderLine_MoreWorkReqCacheItem = Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.Get(_assetModelID, _assetSerialNo, _assetTypeID, _checkedInDate, _compositeOwnerClientID, _consignmentClientID, _filterAssetMatchTypeID, _filterAssetStatusID, _inStockHandlingUnitStockLocationName, _inStockStockLocationName, _inStockStockLocationNo, _inStockStockLocationStockLocationID, _locationID, _manufacturerID, _returnReasonID, _modelGroupID, _workflowTypeID, _serviceContractID)
            ' The arguments to Get above follow a different positional order from this
            ' constructor's parameters. Any change to Get's signature must be matched argument by
            ' argument, or filters will silently land in the wrong slots. Checking Success here
            ' lets GenerateReport read Data without testing it again.
            If Not _salesOrderLine_MoreWorkReqCacheItem.Success Then
                Throw New Structures.CacheItemException(_salesOrderLine_MoreWorkReqCacheItem)
            End If

        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

            ' The same cached Data is handed to both the report and the grid section. The page
            ' type chosen here is what the grid later reads through _report.PageType.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _salesOrderLine_MoreWorkReqCacheItem.Data)

            ' Must come after the assignment above, because the grid method dereferences _report.
            SalesOrderLine_MoreWorkReqGrid()

            Return _report

        End Function

        Private Sub SalesOrderLine_MoreWorkReqGrid()

            ' Takes the page type from the report so the section matches the report's landscape
            ' layout. The numeric and Boolean positional arguments are passed as literals and are
            ' not derived from any input.
            Dim gs = New GridSection(_report.PageType, _salesOrderLine_MoreWorkReqCacheItem.Data, AbstractBorderType.Outer, , 8, False)

            ' Columns appear left to right in call order. Each one binds a field constant to its
            ' header text, and the header is display text only, so the constant alone decides
            ' which data fills the column.
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.ASSETSERIALNO, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Serial No",, , width:=90)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.LOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Location",, , width:=150)
            ' vbCrLf splits a header over two lines, which lets wide labels fit narrower columns.
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Stock" & vbCrLf & "Location",, , width:=150)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Handling" & vbCrLf & "Unit",, , width:=150)
            ' The data comes from INSTOCKSTOCKLOCATIONNAME even though the header reads "Stock
            ' Item Ref", while the "Stock Location" column above uses a different field.
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.INSTOCKSTOCKLOCATIONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Stock Item" & vbCrLf & "Ref",, , width:=150)
            ' The only masked, right-aligned column. The "{0:f0}" format prints fixed-point with
            ' no decimals, so 3 shows as "3" and 2.6 would round to "3".
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.INSTOCKSTOCKLOCATIONNO, ColumnType.MaskedColumn, , AlignmentH.MiddleRight, "Layer",, , width:=60, format:="{0:f0}")
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Consignment" & vbCrLf & "Client",, , width:=150)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Owner" & vbCrLf & "(or Suggested)",, , width:=150)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.ASSETMATCHTYPENAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Check In" & vbCrLf & "Status",, , width:=150)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.ASSETSTATUSNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Asset" & vbCrLf & "Status",, , width:=150)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.WORKFLOWTYPENAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Workflow",, , width:=120)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.SERVICECONTRACTNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Service Contract",, , width:=120)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.RETURNREASONNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Return" & vbCrLf & "Reason",, , width:=160)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.ASSETTYPENAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Asset" & vbCrLf & "Type",, , width:=90)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.ASSETMODELNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Model",, , width:=150)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.MODELGROUPNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Model" & vbCrLf & "Group",, , width:=150)
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.MANUFACTURERNAME, ColumnType.TextColumn, , AlignmentH.MiddleLeft, "Manufacturer",, , width:=150)
            ' Although declared as a text column, the format string renders the value as a
            ' two-digit day, an abbreviated month name and a four-digit year, centred in the cell.
            gs.AddColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.CHECKEDINDATE, ColumnType.TextColumn, , AlignmentH.MiddleCenter, "Checked In" & vbCrLf & "Date",, , width:=90, format:="{0:dd MMM yyyy}")

            ' The only section added, so the report consists of this single grid followed by a
            ' full spacer.
            _report.AddSection(gs, SpacerType.Full)

        End Sub


    End Class
End Namespace
