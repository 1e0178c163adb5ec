' Produces an A4 landscape grid report of transfer lists, filtered by status, reference, source
' and destination locations, four stock-location name filters and a date range. The constructor
' stores the twelve filter values and fetches the matching list at once, throwing if the fetch
' fails. This means construction is the step that can fail, while GenerateReport only lays out
' data it already holds. GenerateReport creates the report over the fetched data and hands control
' to PickList_ListGrid. That method adds one grid section containing text columns, one
' date-formatted column and four summed count columns.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Namespace Global.GALROREN.Common.Reports.PickList.Excel
	Public Class Report
		Implements Interfaces.IReport

		''' <summary>
		''' Reassigned by each GenerateReport call; PickList_ListGrid depends on it being set first
		''' for PageType and AddSection.
		''' </summary>
		Private _report As Rendering.RalnoRoReport
		''' <summary>
		''' Nullable filters can be passed as Nothing; the shown code forwards them to Get
		''' unchanged, without checking them.
		''' </summary>
		Private ReadOnly _filterPickListStatusID As Integer?
		Private ReadOnly _pickListRef As String
		Private ReadOnly _fromLocationID As Integer?
		Private ReadOnly _fromStockLocationID As Integer?
		Private ReadOnly _toLocationID As Integer?
		Private ReadOnly _toStockLocationID As Integer?
		Private ReadOnly _filterHandlingUnitStockLocationName As String
		Private ReadOnly _filterStockCageStockLocationName As String
		Private ReadOnly _filterDispatchPalletStockLocationName As String
		Private ReadOnly _filterDeliveryPalletStockLocationName As String
		Private ReadOnly _dateFrom As Date?
		Private ReadOnly _dateTo As Date?

		Private ReadOnly _pickList_ListCacheItem As CacheItem

		Public Sub New(FilterPickListStatusID As Integer?, PickListRef As String, FromLocationID As Integer?, FromStockLocationID As Integer?, ToLocationID As Integer?, ToStockLocationID As Integer?, FilterHandlingUnitStockLocationName As String, FilterStockCageStockLocationName As String, FilterDispatchPalletStockLocationName As String, FilterDeliveryPalletStockLocationName As String, DateFrom As Date?, DateTo As Date?)
			_filterPickListStatusID = FilterPickListStatusID
			_pickListRef = PickListRef
			_fromLocationID = FromLocationID
			_fromStockLocationID = FromStockLocationID
			_toLocationID = ToLocationID
			_toStockLocationID = ToStockLocationID
			_filterHandlingUnitStockLocationName = FilterHandlingUnitStockLocationName
			_filterStockCageStockLocationName = FilterStockCageStockLocationName
			_filterDispatchPalletStockLocationName = FilterDispatchPalletStockLocationName
			_filterDeliveryPalletStockLocationName = FilterDeliveryPalletStockLocationName
			_dateFrom = DateFrom
			_dateTo = DateTo

			' Get takes its arguments positionally in its own order: locations first, then
			' reference, dates, two name filters, stock locations, status, and the last two name
			' filters. Matching by position, not by name, is what keeps each filter in the right
			' slot.
			_pickList_ListCacheItem = Helpers.APSV.DataLayer.PickList_List.[Get](_fromLocationID, _toLocationID, _pickListRef, _dateFrom, _dateTo, _filterHandlingUnitStockLocationName, _filterStockCageStockLocationName, _fromStockLocationID, _toStockLocationID, _filterPickListStatusID, _filterDispatchPalletStockLocationName, _filterDeliveryPalletStockLocationName)
			' Throwing in the constructor means an instance never carries a failed cache item into
			' GenerateReport.
			If Not _pickList_ListCacheItem.Success Then Throw New Structures.CacheItemException(_pickList_ListCacheItem, False, False)

		End Sub

		''' <summary>
		''' Fixed name, unlike the pick-list-item report, which takes its name from the caller.
		''' </summary>
		Public ReadOnly Property DocumentFileName As String = "Transfer Lists Report" Implements Interfaces.IReport.DocumentFileName

		Public Function GenerateReport() As Rendering.RalnoRoReport Implements Interfaces.IReport.GenerateReport
			_report = New Rendering.RalnoRoReport(PageTypes.A4_Landscape, _pickList_ListCacheItem.Data)
			PickList_ListGrid()

			Return _report
		End Function

		Private Sub PickList_ListGrid()
			'Grid
			Dim grid As New GridSection(_report.PageType, _pickList_ListCacheItem.Data, AbstractBorderType.HorizontalLines, False, 8)

			' Every column here passes an explicit trailing numeric argument: 90 for short values,
			' 150 for location names, 60 for the counts.
			grid.AddColumn(DAL.Silos.PickList_List.Fields.PICKLISTREF, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Transfer No", "", Nothing, 90)
			grid.AddColumn(DAL.Silos.PickList_List.Fields.FROMLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "From" & vbCrLf & "Location", "", Nothing, 150)
			grid.AddColumn(DAL.Silos.PickList_List.Fields.FROMSTOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "From Outbound" & vbCrLf & "Stock Location", "", Nothing, 150)
			grid.AddColumn(DAL.Silos.PickList_List.Fields.TOLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "To" & vbCrLf & "Location", "", Nothing, 150)
			grid.AddColumn(DAL.Silos.PickList_List.Fields.TOSTOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "To Inbound" & vbCrLf & "Stock Location", "", Nothing, 150)
			' The composite format "{0:dd MMM yyyy}" renders the value as a two-digit day, an
			' abbreviated month name from the current culture, and a four-digit year.
			grid.AddColumn(DAL.Silos.PickList_List.Fields.PICKDATE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Transfer Date", "", Nothing, 90, Nothing, Nothing, "{0:dd MMM yyyy}")
			grid.AddColumn(DAL.Silos.PickList_List.Fields.VEHICLEREG, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Vehicle Reg", "", Nothing, 90)
			' "{0:n0}" shows whole numbers with group separators and no decimals; for example,
			' 1234 becomes "1,234" under an English culture. Sum asks the grid to total this
			' column, and the same applies to the next three count columns.
			grid.AddColumn(DAL.Silos.PickList_List.Fields.PICKLISTITEM_HANDLINGUNITCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of" & vbCrLf & "Handling Units", "", Nothing, 60, Nothing, Nothing, "{0:n0}")
			grid.AddColumn(DAL.Silos.PickList_List.Fields.PICKLISTITEM_STOCKCAGECOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of" & vbCrLf & "Stock Cages", "", Nothing, 60, Nothing, Nothing, "{0:n0}")
			grid.AddColumn(DAL.Silos.PickList_List.Fields.PICKLISTITEM_DISPATCHPALLETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of" & vbCrLf & "Dispatch Pallets", "", Nothing, 60, Nothing, Nothing, "{0:n0}")
			grid.AddColumn(DAL.Silos.PickList_List.Fields.PICKLISTITEM_DELIVERYPALLETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of" & vbCrLf & "Delivery Pallets", "", Nothing, 60, Nothing, Nothing, "{0:n0}")
			' Status is added last, so it appears as the rightmost column.
			grid.AddColumn(DAL.Silos.PickList_List.Fields.PICKLISTSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Status", "", Nothing, 90)

			_report.AddSection(grid, Constants.SpacerType.Full)

		End Sub

	End Class


End Namespace
