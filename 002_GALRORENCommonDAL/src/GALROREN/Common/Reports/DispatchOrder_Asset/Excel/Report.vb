' Builds a report listing the sales order lines for dispatch, filtered by asset type, dispatch
' order, asset model and dispatch approved status. The constructor fetches the data once through
' the data layer and throws straight away if the fetch fails, so a Report object only exists with
' usable data. GenerateReport then creates the report from that data and adds a single grid
' section with one text column per field. Columns appear in the order they are added.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Namespace Global.GALROREN.Common.Reports.DispatchOrder_Asset.Excel

    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Created anew on each GenerateReport call. The grid helper reads its PageType, so it must
        ''' be set before SalesOrderLine_ByDispatchOrderIDGrid runs.
        ''' </summary>
        Private _report As RalnoRoReport

        ''' <summary>
        ''' Nullable filter values, stored as given and passed only to the data layer fetch.
        ''' </summary>
        Private ReadOnly _dispatchApprovedStatusID As Integer?
        Private ReadOnly _assetTypeID As Integer?
        Private ReadOnly _dispatchOrderID As Integer?
        Private ReadOnly _assetModelID As Integer?
        ''' <summary>
        ''' Holds the fetch result for the lifetime of the object. Repeated GenerateReport calls
        ''' reuse this data and do not query again.
        ''' </summary>
        Private ReadOnly _salesOrderLine_ByDispatchOrderIDCacheItem As DAL.Framework.CacheItem

        ''' <summary>
        ''' Read-only auto property: the constructor assigns its backing field _DocumentFileName to
        ''' give it a value.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

        Public Sub New(documentFileName As String, DispatchApprovedStatusID As Integer?, AssetTypeID As Integer?, DispatchOrderID as Integer?, AssetModelID As Integer?)

            _DocumentFileName = DocumentFileName
            _dispatchApprovedStatusID = dispatchApprovedStatusID
            _assetTypeID = AssetTypeID
            _dispatchOrderID = DispatchOrderID
            _assetModelID = AssetModelID

            ' The Get call takes its arguments in a different order from the constructor (asset
            ' type, dispatch order, model, approved status). Keep them aligned if either signature
            ' changes.
            _salesOrderLine_ByDispatchOrderIDCacheItem = APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.Get(_assetTypeID, _dispatchOrderID, _assetModelID, _dispatchApprovedStatusID)
            ' Fails the construction with the cache item attached, so GenerateReport never runs on
            ' a failed fetch.
            If Not _salesOrderLine_ByDispatchOrderIDCacheItem.Success Then
                Throw New CacheItemException(_salesOrderLine_ByDispatchOrderIDCacheItem)
            End If

        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

            ' The report is given the same data object as the grid, on an A4 landscape page.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _salesOrderLine_ByDispatchOrderIDCacheItem.Data)

            SalesOrderLine_ByDispatchOrderIDGrid()

            Return _report

        End Function

        Private Sub SalesOrderLine_ByDispatchOrderIDGrid()

            ' The trailing "Total" follows nine skipped optional arguments, so its position
            ' decides which parameter receives it. The grid binds to the same Data as the report.
            Dim gridSection As New GridSection(_report.PageType, _salesOrderLine_ByDispatchOrderIDCacheItem.Data, AbstractBorderType.All, , , ,,,,"Total")

            ' The last argument given is the column width: 90 here, 140 to 160 for the wider name
            ' columns further down.
            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.ASSETSERIALNO, ColumnType.TextColumn, , , "Serial No", , , 90)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.LOCATIONNAME, ColumnType.TextColumn, , , "Location", , , 90)

            ' vbNewLine splits the header over two lines, "Stock" above "Location".
            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.TextColumn, , , "Stock" & vbNewLine & "Location", , , 90)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.TextColumn, , , "Handling" & vbNewLine & "Unit", , , 90)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME, ColumnType.TextColumn, , , "Stock Cage" & vbNewLine & "Ref & Layer", , , 90)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.DISPATCHLAYERSTOCKLOCATIONFULLNAME, ColumnType.TextColumn, , , "Dispatch Pallet" & vbNewLine & "Ref & Layer", , , 90)

            ' The date is shown as a two-digit day, abbreviated month name and four-digit year,
            ' centred. This is the only column that names its summary type, and that type is None.
            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.DISPATCHAPPROVEDDATE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Dispatch" & vbNewLine & "Approved Date", , , 90, , , "{0:dd MMM yyyy}")

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.DISPATCHAPPROVEDUSERINITIALS, ColumnType.TextColumn, , , "Dispatch" & vbNewLine & "Approved By", , , 90)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.DISPATCHEDTEXT, ColumnType.TextColumn, , , "Dispatched", , , 140)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.DISPATCHAPPROVEDSTATUSNAME, ColumnType.TextColumn, , , "Dispatch Status", , , 140)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextColumn, , , "Consignment Client", , , 140)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.OWNERCLIENTNAME, ColumnType.TextColumn, , , "Owner", , , 160)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.SERVICECONTRACTNAME, ColumnType.TextColumn, , , "Service Contract", , , 140)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.ASSETTYPENAME, ColumnType.TextColumn, , , "Asset Type", , , 140)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.ASSETMODELNAME, ColumnType.TextColumn, , , "Model", , , 140)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.MODELGROUPNAME, ColumnType.TextColumn, , , "Model Group", , , 120)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.RETURNREASONNAME, ColumnType.TextColumn, , , "Return" & vbNewLine & "Reason", , , 160)

            gridSection.AddColumn(SalesOrderLine_ByDispatchOrderID.Fields.CRITICALFAILURECATEGORYNAME, ColumnType.TextColumn, , , "Failure Category", , , 120)

            ' Adds the single grid as the report's only section, with a full spacer.
            _report.AddSection(gridSection, SpacerType.Full)

        End Sub

    End Class

End Namespace
