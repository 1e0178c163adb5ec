' Builds a landscape A4 grid report of asset check-in records matching the given filters. The
' constructor stores the filters and fetches the matching rows through the data layer straight
' away, so a failed fetch stops the report object from being created at all. GenerateReport then
' wraps the fetched data in a new report and calls AssetCheckIn_ListGrid, which adds one grid
' section. That grid method reads the report's page type, so it relies on GenerateReport having
' assigned the report field first.
Imports GALROREN.Common.DAL
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures

Imports Csr = RalnoRo.Reporting
Imports XSL = OfficeOpenXml

Namespace Global.GALROREN.Common.Reports.AssetCheckIn.Excel
    Public Class Report
        Implements Csr.Interfaces.IReport

        ''' <summary>
        ''' Nothing until GenerateReport runs. GenerateReport replaces it on each call, and
        ''' AssetCheckIn_ListGrid reads it.
        ''' </summary>
        Private _report As Csr.Rendering.RalnoRoReport

        Private ReadOnly _dateFrom As Date?
        Private ReadOnly _dateTo As Date?
        Private ReadOnly _salesOrderID As Integer?
        Private ReadOnly _filterConveyorStatusID As Integer?
        Private ReadOnly _dBSearchText As String
        Private ReadOnly _assetTypeID As Integer?
        Private ReadOnly _assetModelID As Integer?
        Private ReadOnly _badgeClientID As Integer?
        Private ReadOnly _labelClientID As Integer?

        ''' <summary>
        ''' Holds the result of the constructor's fetch. GenerateReport and the grid builder both
        ''' read its Data, so every report built from this instance shows the same rows.
        ''' </summary>
        Private ReadOnly _assetCheckIn_ListCacheItem As DAL.Framework.CacheItem

        Public ReadOnly Property DocumentFileName As String = "Check In API Calls Report" Implements Csr.Interfaces.IReport.DocumentFileName

        ''' <summary>
        ''' Every filter is nullable or a string, so callers can leave a filter out by passing
        ''' Nothing.
        ''' </summary>
        Public Sub New(DateFrom As Date?, DateTo As Date?, SalesOrderID As Integer?, FilterConveyorStatusID As Integer?, DBSearchText As String, AssetTypeID As Integer?, AssetModelID As Integer?, BadgeClientID As Integer?, LabelClientID As Integer?)
            _dateFrom = DateFrom
            _dateTo = DateTo
            _salesOrderID = SalesOrderID
            _filterConveyorStatusID = FilterConveyorStatusID
            _dBSearchText = DBSearchText
            _assetTypeID = AssetTypeID
            _assetModelID = AssetModelID
            _badgeClientID = BadgeClientID
            _labelClientID = LabelClientID


            ' The arguments are reordered to match Get's parameter list, not the constructor's.
            ' Several of them share the type Integer?, so swapping two positions would still
            ' compile but would filter on the wrong column.
            _assetCheckIn_ListCacheItem = DataLayer.AssetCheckIn_List.Get(_dateFrom, _dateTo, _assetModelID, _badgeClientID, _labelClientID, _dBSearchText, _assetTypeID, _salesOrderID, _filterConveyorStatusID)
            ' An unsuccessful fetch throws here, so a constructed instance always holds successful
            ' data.
            If Not _assetCheckIn_ListCacheItem.Success Then Throw New CacheItemException(_assetCheckIn_ListCacheItem)
        End Sub

        Public Function GenerateReport() As Csr.Rendering.RalnoRoReport Implements Csr.Interfaces.IReport.GenerateReport
            ' The same data object goes both to the report and to the grid section built next.
            _report = New Csr.Rendering.RalnoRoReport(Csr.Constants.PageTypes.A4_Landscape, _assetCheckIn_ListCacheItem.Data)
            ' This must come after the report is created, because the grid section takes its page
            ' type from _report.
            AssetCheckIn_ListGrid()

            Return _report
        End Function

        Private Sub AssetCheckIn_ListGrid()
            ' Font size 8 and the narrow widths below fit all seventeen columns on a landscape
            ' page. "Total" is passed as the left-hand text of the grid's aggregate row.
            Dim sectionGrid As New Csr.Sections.GridSection(_report.PageType, _assetCheckIn_ListCacheItem.Data, Csr.Constants.AbstractBorderType.HorizontalLines, fontSize:=8, aggregateLeftHandSideText:="Total")
            ' Each caption joined with vbCrLf is split over two header lines.
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.DELIVERYPALLETSTOCKLOCATIONNAME, Csr.Constants.ColumnType.TextColumn, caption:="Delivery" & vbCrLf & "Pallet", width:=120)
            ' The standard .NET pattern prints a time as a two-digit day, an abbreviated month, a
            ' four-digit year and a 24-hour time, so 2:07 pm shows as 14:07.
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.ADDEDDATETIME, Csr.Constants.ColumnType.TextColumn, caption:="API Call" & vbCrLf & "Date/Time", width:=140, alignment:=Csr.Constants.AlignmentH.MiddleCenter, format:="{0:dd MMM yyyy HH:mm}")
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.UNIQUEIDENTIFIER, Csr.Constants.ColumnType.TextColumn, caption:="Unique" & vbCrLf & "Identifier", width:=150)
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.ASSETSERIALNO, Csr.Constants.ColumnType.TextColumn, caption:="Serial No", width:=150)
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.ASSETTYPENAME, Csr.Constants.ColumnType.TextColumn, caption:="Asset Type", width:=120)
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.ASSETMODEL, Csr.Constants.ColumnType.TextColumn, caption:="Model", width:=120)
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.MANUFACTURER, Csr.Constants.ColumnType.TextColumn, caption:="Manufacturer", width:=150)
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.MODULESERIALNO, Csr.Constants.ColumnType.TextColumn, caption:="Module" & vbCrLf & "Serial No", width:=150)
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.BADGE, Csr.Constants.ColumnType.TextColumn, caption:="Badge", width:=150)
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.LABEL, Csr.Constants.ColumnType.TextColumn, caption:="Label", width:=150)
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.MANUFACTURERSERIALNO, Csr.Constants.ColumnType.TextColumn, caption:="Manufacturer" & vbCrLf & "Serial / GUID", width:=150)
            ' With "{0:f0}", a stored value of 2019.0 prints as "2019", with no decimals and no
            ' grouping separator.
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.MANUFACTUREYEAR, Csr.Constants.ColumnType.MaskedColumn, caption:="Year of" & vbCrLf & "Manufacture", width:=60, alignment:=Csr.Constants.AlignmentH.MiddleRight, format:="{0:f0}")
            ' A checkbox column shows this true/false field as a box instead of text.
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.HASATTACHEDASSET, Csr.Constants.ColumnType.CheckboxColumn, caption:="Attached" & vbCrLf & "Asset?", width:=60, alignment:=Csr.Constants.AlignmentH.MiddleCenter)
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.SHORTERRORMESSAGE, Csr.Constants.ColumnType.TextColumn, caption:="Error" & vbCrLf & "Message", width:=300)
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.SHORTWARNINGMESSAGE, Csr.Constants.ColumnType.TextColumn, caption:="Warning" & vbCrLf & "Message", width:=300)
            ' The lane number uses the same no-decimal format as the manufacture year, so lane 3
            ' prints as "3".
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.LANENO, Csr.Constants.ColumnType.MaskedColumn, caption:="Conveyor" & vbCrLf & "Lane", width:=60, alignment:=Csr.Constants.AlignmentH.MiddleRight, format:="{0:f0}")
            sectionGrid.AddColumn(AssetCheckIn_List.Fields.CONVEYORSTATUSNAME, Csr.Constants.ColumnType.TextColumn, caption:="Status", width:=150)
            ' The section is added only after all its columns are defined.
            _report.AddSection(sectionGrid)
        End Sub

    End Class
End Namespace
