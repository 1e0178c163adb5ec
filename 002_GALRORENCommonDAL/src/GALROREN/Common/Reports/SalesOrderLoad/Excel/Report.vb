' Builds an A4 landscape grid report of sales order loads, filtered by load number, load status,
' load type, haulier type, haulier, consignment client, sales order and a scheduled delivery date
' range. The constructor stores the filters and fetches the matching rows at once through
' APSV.DataLayer.SalesOrderLoad_List.Get. If the fetch does not succeed it throws
' CacheItemException, so a constructed instance always holds a successful cache item.
' GenerateReport then creates the report over that data and calls SalesOrderLoad_ListGrid, which
' defines thirteen columns and attaches the grid to the report.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Structures

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Reports.SalesOrderLoad.Excel
Public Class Report : Implements IReport

	''' <summary>
	''' Holds Nothing until GenerateReport assigns it, and SalesOrderLoad_ListGrid reads it, so the
	''' grid builder only works after that assignment.
	''' </summary>
	Private _report As RalnoRoReport
	''' <summary>
	''' Each filter is nullable, may be Nothing, and is used only once, for the fetch in the
	''' constructor.
	''' </summary>
	Private ReadOnly _loadNo As Integer?
	Private ReadOnly _filterSalesOrderLoadStatusID As Integer?
	Private ReadOnly _loadTypeID As Integer?
	Private ReadOnly _haulierTypeID As Integer?
	Private ReadOnly _haulierID As Integer?
	Private ReadOnly _filterConsignmentClientID As Integer?
	Private ReadOnly _filterSalesOrderID As Integer?
	Private ReadOnly _scheduledDeliveryDateFrom As Date?
	Private ReadOnly _scheduledDeliveryDateTo As Date?
	''' <summary>
	''' The fetched result, whose Data is the row source for both the report and its grid.
	''' </summary>
	Private ReadOnly _salesOrderLoad_ListCacheItem As CacheItem
	Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
	Public Sub New(
		ByVal LoadNo As Integer?,
		ByVal FilterSalesOrderLoadStatusID As Integer?,
		ByVal LoadTypeID As Integer?,
		ByVal HaulierTypeID As Integer?,
		ByVal HaulierID As Integer?,
		ByVal FilterConsignmentClientID As Integer?,
		ByVal FilterSalesOrderID As Integer?,
		ByVal ScheduledDeliveryDateFrom As Date?,
		ByVal ScheduledDeliveryDateTo As Date?)

		Me.DocumentFileName = "Consignment Loads Report"

		Me._loadNo = LoadNo
		Me._filterSalesOrderLoadStatusID = FilterSalesOrderLoadStatusID
		Me._loadTypeID = LoadTypeID
		Me._haulierTypeID = HaulierTypeID
		Me._haulierID = HaulierID
		Me._filterConsignmentClientID = FilterConsignmentClientID
		Me._filterSalesOrderID = FilterSalesOrderID
		Me._scheduledDeliveryDateFrom = ScheduledDeliveryDateFrom
		Me._scheduledDeliveryDateTo = ScheduledDeliveryDateTo

		' The arguments are positional and follow a different order from the constructor's
		' parameters, so any change must keep each value lined up with the Get parameter it feeds.
		Me._salesOrderLoad_ListCacheItem = APSV.DataLayer.SalesOrderLoad_List.Get(
			Me._filterSalesOrderID,
			Me._haulierID,
			Me._haulierTypeID,
			Me._loadNo,
			Me._loadTypeID,
			Me._filterConsignmentClientID,
			Me._filterSalesOrderLoadStatusID,
			Me._scheduledDeliveryDateFrom,
			Me._scheduledDeliveryDateTo)

		' Throwing here stops construction, so GenerateReport never runs against a failed fetch;
		' the exception carries the failed cache item.
		If Not Me._salesOrderLoad_ListCacheItem.Success Then
			Throw New Structures.CacheItemException(Me._salesOrderLoad_ListCacheItem)
		End If
	End Sub

	Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
		' Each call builds a new report and replaces the previous one in _report.
		Me._report = New RalnoRoReport(PageTypes.A4_Landscape, Me._salesOrderLoad_ListCacheItem.Data)

		' This call must come after the assignment above, because the grid takes the report's
		' PageType and adds itself to the report.
		SalesOrderLoad_ListGrid()

		Return Me._report
	End Function
	Private Sub SalesOrderLoad_ListGrid()

		Dim grid As New GridSection(Me._report.PageType, Me._salesOrderLoad_ListCacheItem.Data)

		' "{0:f0}" shows the value with no decimals and no grouping, so 1234 renders as "1234".
		grid.AddColumn(SalesOrderLoad_List.Fields.LOADNO, ColumnType.MaskedColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Load No", width:=60, format:="{0:f0}")
		grid.AddColumn(SalesOrderLoad_List.Fields.LOADTYPENAME, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Load Type", width:=90)
		' vbCrLf splits the header over two lines, and the format gives a two-digit day, an
		' abbreviated month name and a four-digit year.
		grid.AddColumn(SalesOrderLoad_List.Fields.SCHEDULEDCOLLECTIONDATE, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleCenter, "Scheduled" & vbCrLf & "Collection Date", width:=120, format:="{0:dd MMM yyyy}")
		grid.AddColumn(SalesOrderLoad_List.Fields.SCHEDULEDDELIVERYDATE, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleCenter, "Scheduled" & vbCrLf & "Delivery Date", width:=120, format:="{0:dd MMM yyyy}")
		grid.AddColumn(SalesOrderLoad_List.Fields.ORIGINATORCLIENTNAMETEXT, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Originator", width:=180)
		grid.AddColumn(SalesOrderLoad_List.Fields.HAULIERTYPENAME, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Haulier Type", width:=120)
		grid.AddColumn(SalesOrderLoad_List.Fields.HAULIERNAME, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Haulier", width:=120)
		grid.AddColumn(SalesOrderLoad_List.Fields.HAULIERBOOKINGREF, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Haulier" & vbCrLf & "Booking Ref", width:=90)
		grid.AddColumn(SalesOrderLoad_List.Fields.VEHICLEREG, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Vehicle Reg", width:=100)
		grid.AddColumn(SalesOrderLoad_List.Fields.DRIVERNAME, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Driver Name", width:=120)
		' This is the only column with a sum summary, and "{0:n0}" groups digits with no decimals,
		' so 1234 renders as "1,234" under an English culture.
		grid.AddColumn(SalesOrderLoad_List.Fields.SALESORDERCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.sum, AlignmentH.MiddleRight, "No of" & vbCrLf & "Orders", width:=60, format:="{0:n0}")
		grid.AddColumn(SalesOrderLoad_List.Fields.LASTUPDATEDTEXT, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Last Updated", width:=150)
		grid.AddColumn(SalesOrderLoad_List.Fields.SALESORDERLOADSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.none, AlignmentH.MiddleLeft, "Load Status", width:=120)

		Me._report.AddSection(grid, SpacerType.Full)
	End Sub

End Class
End Namespace
