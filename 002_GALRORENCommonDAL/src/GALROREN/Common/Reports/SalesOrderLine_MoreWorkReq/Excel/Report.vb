Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common

Namespace Global.GALROREN.Common.Reports.SalesOrderLine_MoreWorkReq.Excel
    ''' <summary>
    ''' Fetches the data when constructed and renders only when GenerateReport is called, so a
    ''' failed fetch surfaces before any report object is built.
    ''' </summary>
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Nothing until GenerateReport runs, and each call replaces it with a new report built
        ''' from the same fetched data.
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

        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

        ''' <summary>
        ''' Any filter left as Nothing or an empty string is passed through unchanged to the data
        ''' call.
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
            ' Throwing here means no Report instance ever holds a failed cache item, so
            ' GenerateReport can read Data without checking Success.
            If Not _salesOrderLine_MoreWorkReqCacheItem.Success Then
                Throw New Structures.CacheItemException(_salesOrderLine_MoreWorkReqCacheItem)
            End If

        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

            ' Uses the data fetched in the constructor, so calling this twice builds two reports
            ' without querying again.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _salesOrderLine_MoreWorkReqCacheItem.Data)

            ' Must run after _report is assigned, because the grid reads _report.PageType.
            SalesOrderLine_MoreWorkReqGrid()

            Return _report

        End Function

        Private Sub SalesOrderLine_MoreWorkReqGrid()

            ' Bound to the same data set as the report, so every row fetched becomes a grid row.
            Dim gs = New GridSection(_report.PageType, _salesOrderLine_MoreWorkReqCacheItem.Data, AbstractBorderType.Outline, , 8, False)

            ' Columns appear in the sheet in the order they are added, so reordering these lines
            ' reorders the columns.
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.ASSETSERIALNO, ColumnType.text, , AlignmentH.Left, "Serial No",, , fixedWidth:=90)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.LOCATIONNAME, ColumnType.text, , AlignmentH.Left, "Location",, , fixedWidth:=150)
            ' vbCrLf splits the header over two lines, which keeps long headers inside the fixed
            ' column width.
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.text, , AlignmentH.Left, "Stock" & vbCrLf & "Location",, , fixedWidth:=150)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME, ColumnType.text, , AlignmentH.Left, "Handling" & vbCrLf & "Unit",, , fixedWidth:=150)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.INSTOCKSTOCKLOCATIONNAME, ColumnType.text, , AlignmentH.Left, "Stock Item" & vbCrLf & "Ref",, , fixedWidth:=150)
            ' Numeric and right-aligned so layers line up, and "{0:f0}" drops decimals, e.g. 3.0
            ' shows as "3".
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.INSTOCKSTOCKLOCATIONNO, ColumnType.number, , AlignmentH.Right, "Layer",, , fixedWidth:=60, numericFormat:="{0:f0}")
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.CONSIGNMENTCLIENTNAME, ColumnType.text, , AlignmentH.Left, "Consignment" & vbCrLf & "Client",, , fixedWidth:=150)
            ' The header shows that this column can hold a suggested owner as well as an actual
            ' one.
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.text, , AlignmentH.Left, "Owner" & vbCrLf & "(or Suggested)",, , fixedWidth:=150)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.ASSETMATCHTYPENAME, ColumnType.text, , AlignmentH.Left, "Check In" & vbCrLf & "Status",, , fixedWidth:=150)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.ASSETSTATUSNAME, ColumnType.text, , AlignmentH.Left, "Asset" & vbCrLf & "Status",, , fixedWidth:=150)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.WORKFLOWTYPENAME, ColumnType.text, , AlignmentH.Left, "Workflow",, , fixedWidth:=120)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.SERVICECONTRACTNAME, ColumnType.text, , AlignmentH.Left, "Service Contract",, , fixedWidth:=120)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.RETURNREASONNAME, ColumnType.text, , AlignmentH.Left, "Return" & vbCrLf & "Reason",, , fixedWidth:=160)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.ASSETTYPENAME, ColumnType.text, , AlignmentH.Left, "Asset" & vbCrLf & "Type",, , fixedWidth:=90)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.ASSETMODELNAME, ColumnType.text, , AlignmentH.Left, "Model",, , fixedWidth:=150)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.MODELGROUPNAME, ColumnType.text, , AlignmentH.Left, "Model" & vbCrLf & "Group",, , fixedWidth:=150)
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.MANUFACTURERNAME, ColumnType.text, , AlignmentH.Left, "Manufacturer",, , fixedWidth:=150)
            ' "{0:dd MMM yyyy}" shows a two-digit day, abbreviated month name and four-digit year,
            ' centred in the column.
            gs.AddColumn(Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields.CHECKEDINDATE, ColumnType.text, , AlignmentH.Center, "Checked In" & vbCrLf & "Date",, , fixedWidth:=90, numericFormat:="{0:dd MMM yyyy}")

            ' Added only after every column is defined, so the section goes in complete, followed
            ' by a large spacer.
            _report.AddSection(gs, SpacerType.Large)

        End Sub


    End Class
End Namespace
