' Builds an A4 landscape grid report of pending foreign assets on sales order lines, filtered by
' six values: a serial number string and five nullable integer IDs. The constructor stores the
' filters and loads the matching rows at once through
' DataLayer.SalesOrderLine_ForeignAssetPendingList, throwing a CacheItemException if that load
' fails, so any constructed instance holds successfully loaded data. GenerateReport wraps that
' data in a new RalnoRoReport and then calls the grid builder, which reads the report's page type
' and adds one sixteen-column grid section. The filters cannot change after construction, and
' every GenerateReport call reuses the same loaded rows.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.SalesOrderLine_ForeignAssetPendingBreakdown.Excel

    Public Class Report
        Implements IReport


#Region " Variables "

        ''' <summary>
        ''' A new report is created on each GenerateReport call, and the grid builder reads it, so
        ''' it must be set before the grid is built.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _consignmentClientID As Nullable(Of Integer)
        Private ReadOnly _foreignAssetStatusID As Nullable(Of Integer)
        Private ReadOnly _salesOrderID As Nullable(Of Integer)
        Private ReadOnly _assetTypeID As Nullable(Of Integer)
        Private ReadOnly _assetSerialNo As String
        Private ReadOnly _locationID As Nullable(Of Integer)
        ''' <summary>
        ''' Holds the result of the load made in the constructor; its Data feeds both the report and
        ''' its grid section.
        ''' </summary>
        Private ReadOnly _salesOrderLine_ForeignAssetPendingListCacheItem As CacheItem
        Public ReadOnly Property DocumentFileName As String = "Foreign Assets (Pending) Breakdown Report" Implements IReport.DocumentFileName

#End Region

#Region " Initialisation "

        Public Sub New(ByVal ConsignmentClientID As Nullable(Of Integer), ByVal ForeignAssetStatusID As Nullable(Of Integer), ByVal SalesOrderID As Nullable(Of Integer), ByVal AssetTypeID As Nullable(Of Integer), ByVal AssetSerialNo As String, ByVal LocationID As Nullable(Of Integer))

            _consignmentClientID = ConsignmentClientID
            _foreignAssetStatusID = ForeignAssetStatusID
            _salesOrderID = SalesOrderID
            _assetTypeID = AssetTypeID
            _assetSerialNo = AssetSerialNo
            _locationID = LocationID


            ' Get takes the filters in a different order from the constructor (serial, type,
            ' client, location, order, status), so keep this argument order when adding or moving
            ' a filter.
            _salesOrderLine_ForeignAssetPendingListCacheItem = DataLayer.SalesOrderLine_ForeignAssetPendingList.Get(_assetSerialNo, _assetTypeID, _consignmentClientID, _locationID, _salesOrderID, _foreignAssetStatusID)
            ' Because construction fails here, GenerateReport can read Data without checking
            ' Success again.
            If Not _salesOrderLine_ForeignAssetPendingListCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_ForeignAssetPendingListCacheItem, False, False)

        End Sub

#End Region

#Region "Methods"

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

            ' This must run before the grid builder, which reads _report.PageType; in the reverse
            ' order that property would be read from Nothing.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _salesOrderLine_ForeignAssetPendingListCacheItem.Data)

            SalesOrderLine_ForeignAssetPendingListGrid()

            Return _report

        End Function

        Private Sub SalesOrderLine_ForeignAssetPendingListGrid()

            ' The grid covers the whole loaded data set and takes its page type from the report,
            ' so it matches the A4 landscape layout.
            Dim gs As New GridSection(_report.PageType, _salesOrderLine_ForeignAssetPendingListCacheItem.Data, AbstractBorderType.All, False, 8, False, Nothing, False, False, "Total")
            ' Columns appear in the order they are added, and vbCrLf in a header splits its text
            ' over two lines.
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.ASSETSERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Serial No",,,90)
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.LOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Location",,,90)
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.FOREIGNASSETSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Foreign Asset" & vbCrLf & "Status",,,150)
            ' This format prints the day, the abbreviated month name, a four-digit year and
            ' 24-hour hours and minutes.
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.FOREIGNASSETCONSIGNMENTCLIENTEMAILSENTDATETIME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Email Sent" & vbCrLf & "Date/Time",,, 90, ,,"{0:dd MMM yyyy HH:mm}")
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Consignment" & vbCrLf & "Client",,, 150)
            ' The f0 format shows the order number with no decimal places, so a value of 1234.0
            ' prints as 1234.
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.SALESORDERNO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Consignment" & vbCrLf & "Order No",,,90,,,"{0:f0}")
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.ORIGINATORCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Originator",,, 150)
            ' This format shows the date only, unlike the email column, which also shows hours and
            ' minutes.
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.COMPOSITEDELIVERYDATE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Arrival" & vbCrLf & "Date",,, 90, ,,"{0:dd MMM yyyy}")
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.ASSETTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset Type",,,90)
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.ASSETMODELNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Model",,,150)
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.MANUFACTURERNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Manufacturer",,,150)
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.MODULESERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Module" & vbCrLf & "Serial No",,,120)
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.BADGECLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Badge",,,150)
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.LABELCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Label",,,150)
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.MANUFACTURERSERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Manufacturer" & vbCrLf & "Serial / GUID",,,120)
            ' The f0 format here drops any decimal part, so a year stored as 2015.0 prints as
            ' 2015.
            gs.AddColumn(SalesOrderLine_ForeignAssetPendingList.Fields.MANUFACTUREYEAR, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Year of" & vbCrLf & "Manufacture",,,90,,,"{0:f0}")

            _report.AddSection(gs)

        End Sub

#End Region

    End Class

End Namespace
