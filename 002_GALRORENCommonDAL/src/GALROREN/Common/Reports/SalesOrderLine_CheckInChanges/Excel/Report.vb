' Builds the Excel report of sales order lines whose checked-in asset details differ from the
' original ones, in A4 landscape. The constructor loads the rows once through the data layer for
' the given client, order, check-in date range and service-contract flag, and throws if the load
' fails. GenerateReport then creates the report over those rows and adds one grid section whose
' columns pair each original attribute with its checked-in counterpart. The same loaded rows serve
' as both the report's main data source and the grid's data source.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Constants.AlignmentH
Imports RalnoRo.Reporting.Constants.ColumnSummaryType
Imports RalnoRo.Reporting.Constants.ColumnType
Imports RalnoRo.Reporting.Constants.PageTypes
Imports RalnoRo.Reporting.Constants.SpacerType
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.Helpers.APSV

Namespace Global.GALROREN.Common.Reports.SalesOrderLine_CheckInChanges.Excel
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Assigned only in GenerateReport; SalesOrderLine_CheckInChangeListGrid reads its PageType
        ''' and adds a section to it, so that method must run after this field is set.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _consignmentClientID As Integer?
        Private ReadOnly _salesOrderID As Integer?
        Private ReadOnly _checkedInDateFrom As Date?
        Private ReadOnly _checkedInDateTo As Date?
        Private ReadOnly _isServiceContractDiff As Boolean
        ''' <summary>
        ''' Holds the single load result for the instance; every later report build reuses its Data
        ''' rather than querying again.
        ''' </summary>
        Private ReadOnly _salesOrderLine_CheckInChangeListCacheItem As DAL.Framework.CacheItem
        Public ReadOnly Property DocumentFileName As String = "Check In Differences Report" Implements IReport.DocumentFileName


        ''' <summary>
        ''' All filter arguments are stored and used only here, so changing a filter means
        ''' constructing a new Report. Null nullable arguments are passed through unchanged to the
        ''' data layer.
        ''' </summary>
        Public Sub New(ConsignmentClientID As Integer?, SalesOrderID As Integer?, CheckedInDateFrom As Date?, CheckedInDateTo As Date?, IsServiceContractDiff As Boolean)
            _consignmentClientID = ConsignmentClientID
            _salesOrderID = SalesOrderID
            _checkedInDateFrom = CheckedInDateFrom
            _checkedInDateTo = CheckedInDateTo
            _isServiceContractDiff = IsServiceContractDiff
            ' The sales order ID is passed before the consignment client ID here, which is the
            ' reverse of the constructor's parameter order.
            _salesOrderLine_CheckInChangeListCacheItem = DataLayer.SalesOrderLine_CheckInChangeList.Get(_salesOrderID, _consignmentClientID, _checkedInDateFrom, _checkedInDateTo, _isServiceContractDiff)
            ' Throwing here means no Report instance exists with an unsuccessful load, so
            ' GenerateReport can read Data without checking Success.
            If Not _salesOrderLine_CheckInChangeListCacheItem.Success Then
                Throw New Structures.CacheItemException(_salesOrderLine_CheckInChangeListCacheItem, False, False)
            End If
        End Sub

        ''' <summary>
        ''' Each call replaces _report with a fresh report over the same loaded rows, so sections
        ''' never pile up across repeated calls.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            _report = New RalnoRoReport(PageType:=A4_Landscape, mainDataSource:=_salesOrderLine_CheckInChangeListCacheItem.Data)
            ' This step must come after the assignment above, because the grid builder reads
            ' _report.PageType and adds its section to _report.
            SalesOrderLine_CheckInChangeListGrid()
            Return _report
        End Function

        Private Sub SalesOrderLine_CheckInChangeListGrid()
            ' Takes its page type from the report, so both stay A4 landscape. Borders are off,
            ' text is size 8 and group totals are disabled.
            Dim reportSection As GridSection = New GridSection(pageType:=_report.PageType, dataSource:=_salesOrderLine_CheckInChangeListCacheItem.Data, borders:=AbstractBorderType.None, applyBorderToBlankCell:=False, fontSize:=8, groupByTotals:=False, aggregateLeftHandSideText:="Total")

            ' Columns appear in the order they are added. The widths sum to 2200: 680 for the five
            ' identifying columns, then 760 each for the original and checked-in groups.
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.ASSETSERIALNO,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Serial No",
                                    width:=90)
            ' The format string {0:f0} shows a number in fixed-point form with no decimals, so
            ' 12345.0 renders as 12345. The vbCrLf in the caption splits the header over two
            ' lines.
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.SALESORDERNO,
                                    ColumnType:=MaskedColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Consignment" & vbCrLf & "Order No",
                                    width:=90,
                                    format:="{0:f0}")
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.CONSIGNMENTCLIENTNAME,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Consignment" & vbCrLf & "Client",
                                    width:=200)
            ' A text column with the format {0:dd MMM yyyy}, which shows a two-digit day, an
            ' abbreviated month name and a four-digit year.
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.CHECKEDINDATE,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleCenter,
                                    caption:="Check In" & vbCrLf & "Date",
                                    width:=120,
                                    format:="{0:dd MMM yyyy}")
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.ASSETSTATUSNAME,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Asset" & vbCrLf & "Status",
                                    width:=180)
            ' The five original columns (type, model, manufacturer, year, service contract) match
            ' the five checked-in columns that follow in both order and width, so each difference
            ' sits exactly five columns from its counterpart.
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.ORIGINALASSETTYPENAME,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Original" & vbCrLf & "Asset Type",
                                    width:=160)
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.ORIGINALASSETMODELNAME,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Original" & vbCrLf & "Model",
                                    width:=160)
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.ORIGINALMANUFACTURERNAME,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Original" & vbCrLf & "Manufacturer",
                                    width:=160)
            ' Uses the same f0 format as the order number, so the year shows with no decimal part
            ' and is right-aligned like the matching checked-in year column.
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.ORIGINALMANUFACTUREYEAR,
                                    ColumnType:=MaskedColumn,
                                    alignment:=MiddleRight,
                                    caption:="Original" & vbCrLf & "Year of Manufacture",
                                    width:=120,
                                    format:="{0:f0}")
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.ORIGINALSERVICECONTRACTNAME,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Original" & vbCrLf & "Service Contract",
                                    width:=160)
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.ASSETTYPENAME,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Checked In" & vbCrLf & "Asset Type",
                                    width:=160)
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.ASSETMODELNAME,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Checked In" & vbCrLf & "Model",
                                    width:=160)
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.MANUFACTURERNAME,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Checked In" & vbCrLf & "Manufacturer",
                                    width:=160)
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.MANUFACTUREYEAR,
                                    ColumnType:=MaskedColumn,
                                    alignment:=MiddleRight,
                                    caption:="Checked In" & vbCrLf & "Year of Manufacture",
                                    width:=120,
                                    format:="{0:f0}")
            reportSection.AddColumn(field:=Silos.SalesOrderLine_CheckInChangeList.Fields.SERVICECONTRACTNAME,
                                    ColumnType:=TextColumn,
                                    alignment:=MiddleLeft,
                                    caption:="Checked In" & vbCrLf & "Service Contract",
                                    width:=160)

            ' Until this call the grid is built but not part of the report. The section is added
            ' with a full spacer.
            _report.AddSection(section:=reportSection, SpacerType:=Full)
        End Sub
    End Class
End Namespace
