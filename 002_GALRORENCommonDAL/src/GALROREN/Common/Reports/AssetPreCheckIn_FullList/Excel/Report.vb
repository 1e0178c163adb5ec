' Builds the pre-check-in asset listing as a report made of one grid. The constructor stores
' thirteen optional filters, fetches the matching rows once through the data layer and throws if
' that fetch fails, so an instance only exists once its data is in hand. GenerateReport wraps
' those rows in a new A4 landscape report and then calls the grid builder. The builder reads the
' report's page type and the same rows to lay out twelve columns. Each call to GenerateReport
' rebuilds the report from the rows already held, without fetching again.
Imports GALROREN.Common.DAL
Imports RalnoRo
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.Fields
Imports Constants = RalnoRo.Reporting.Constants
Imports GALROREN.Common.Reports.App.Reporting_Common

Namespace Global.GALROREN.Common.Reports.AssetPreCheckIn_FullList.Excel
    Public Class Report
        Implements Reporting.Interfaces.IReport

        Public ReadOnly Property DocumentFileName As String Implements Reporting.Interfaces.IReport.DocumentFileName
        ''' <summary>
        ''' Only GenerateReport sets this. The grid builder reads its PageType and adds its section
        ''' to it, so it must be assigned before that builder runs.
        ''' </summary>
        Dim _report As Reporting.Rendering.RalnoRoReport

        'Import Variables
        Private ReadOnly _assetSerialNo As String
        ''' <summary>
        ''' The filters are nullable, and a Nothing value is passed on unchanged to the data-layer
        ''' Get call.
        ''' </summary>
        Private ReadOnly _filterAssetPreCheckInStatusID As Integer?
        Private ReadOnly _addedFromDate As DateTime?
        Private ReadOnly _addedToDate As DateTime?
        Private ReadOnly _addedByUID As Integer?
        Private ReadOnly _consignmentClientID As Integer?
        Private ReadOnly _trackingCode As String
        Private ReadOnly _returnReasonID As Integer?
        Private ReadOnly _checkedInFromDate As DateTime?
        Private ReadOnly _checkedInToDate As DateTime?
        Private ReadOnly _checkedInByUID As Integer?
        Private ReadOnly _assetTypeID As Integer?
        Private ReadOnly _assetModelID As Integer?


        'Cache Items
        Private ReadOnly _assetPreCheckInItem_ExportListCacheItem As CacheItem

        ''' <summary>
        ''' All thirteen values reach the data-layer Get in a different positional order than they
        ''' arrive here, with dates first, then IDs and strings. Many share the Integer? or
        ''' DateTime? type, so a swapped argument in that call would still compile; match Get's
        ''' parameter order when editing it.
        ''' </summary>
        Public Sub New(AssetSerialNo As String, FilterAssetPreCheckInStatusID As Integer?, AddedFromDate As DateTime?, AddedToDate As DateTime?, AddedByUID As Integer?, ConsignmentClientID As Integer?, TrackingCode As String, ReturnReasonID As Integer?, CheckedInFromDate As DateTime?, CheckedInToDate As DateTime?, CheckedInByUID As Integer?, AssetTypeID As Integer?, AssetModelID As Integer?)

            'Document Properties
            DocumentFileName = "Pre-Checked In Assets Report"

            'Report Parameters
            _assetSerialNo = AssetSerialNo
            _filterAssetPreCheckInStatusID = FilterAssetPreCheckInStatusID
            _addedFromDate = AddedFromDate
            _addedToDate = AddedToDate
            _addedByUID = AddedByUID
            _consignmentClientID = ConsignmentClientID
            _trackingCode = TrackingCode
            _returnReasonID = ReturnReasonID
            _checkedInFromDate = CheckedInFromDate
            _checkedInToDate = CheckedInToDate
            _checkedInByUID = CheckedInByUID
            _assetTypeID = AssetTypeID
            _assetModelID = AssetModelID

            'Data Collection
            _assetPreCheckInItem_ExportListCacheItem = APSV.DataLayer.AssetPreCheckInItem_ExportList.Get(_addedFromDate, _addedToDate, _checkedInFromDate, _checkedInToDate, _addedByUID, _assetModelID, _assetSerialNo, _assetTypeID, _checkedInByUID, _consignmentClientID, _returnReasonID, _trackingCode, _filterAssetPreCheckInStatusID)
            ' A failed fetch stops construction and hands the cache item to the exception, so
            ' GenerateReport only ever works with a successful item's Data.
            If Not _assetPreCheckInItem_ExportListCacheItem.Success Then
                Throw New CacheItemException(_assetPreCheckInItem_ExportListCacheItem)
            End If
        End Sub

        Public Function GenerateReport() As Reporting.Rendering.RalnoRoReport Implements Reporting.Interfaces.IReport.GenerateReport
            ' The same row data is given to the report here and again to the grid section in the
            ' builder.
            _report = New Reporting.Rendering.RalnoRoReport(Constants.PageTypes.A4_Landscape, _assetPreCheckInItem_ExportListCacheItem.Data)
            ' This call must follow the assignment above, because the grid builder uses _report
            ' for its page type and to add the section.
            Me.AssetPreCheckInItem_ExportListGrid()
            Return _report
        End Function

        ''' <summary>
        ''' Every column uses ColumnSummaryType.None, so no column requests a summary even though
        ''' the grid is given a Total label.
        ''' </summary>
        Private Sub AssetPreCheckInItem_ExportListGrid()

            'Sections 
            Dim grid = New Reporting.Sections.GridSection(_report.PageType, _assetPreCheckInItem_ExportListCacheItem.Data, borders:=Constants.AbstractBorderType.HorizontalLines, showAlternateLineShading:=False, headerFontSize:=8, aggregateLeftHandSideText:="Total", keepTogether:=Nothing)

            'Columns
            grid.AddColumn(ASSETSERIALNO, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Serial No", width:=120)
            ' The format shows a two-digit day, an abbreviated month name, a four-digit year and
            ' 24-hour hours:minutes. The vbCrLf splits the header over two lines.
            grid.AddColumn(ADDEDDATETIME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleRight, "Pre Check In" & vbCrLf & "Date/Time", width:=120, format:="{0:dd MMM yyyy HH:mm}")
            grid.AddColumn(ADDEDBYUSERDISPLAYNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Pre Check In" & vbCrLf & "User", width:=120)
            grid.AddColumn(CONSIGNMENTCLIENTNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Consignment Client", width:=150)
            grid.AddColumn(TRACKINGCODE, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Tracking Code", width:=160)
            grid.AddColumn(RETURNREASONNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Return Reason", width:=120)
            ' This field is shown as a checkbox column rather than as text.
            grid.AddColumn(WORKREQATCHECKINISYES, Constants.ColumnType.CheckboxColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleRight, "Needs Work?", width:=90)
            ' This uses the same date/time format and two-line header as the pre-check-in column,
            ' so the two timestamps line up visually.
            grid.AddColumn(CHECKEDINDATETIME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleRight, "Check In" & vbCrLf & "Date/Time", width:=120, format:="{0:dd MMM yyyy HH:mm}")
            grid.AddColumn(CHECKEDINBYUSERDISPLAYNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Check In" & vbCrLf & "User", width:=120)
            grid.AddColumn(ASSETTYPENAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Asset Type", width:=120)
            grid.AddColumn(ASSETMODELNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Asset Model", width:=100)
            grid.AddColumn(ASSETPRECHECKINSTATUSNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Status", width:=100)

            ' The grid is attached only after all its columns are defined, as the report's single
            ' section.
            _report.AddSection(grid, Constants.SpacerType.Full)

        End Sub

    End Class
End Namespace
