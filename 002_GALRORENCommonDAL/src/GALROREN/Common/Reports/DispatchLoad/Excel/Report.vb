' Builds a single-grid A4 landscape report of dispatch loads, filtered by load number, status,
' load type, haulier, a date range and a chargeable flag. The constructor stores the filters,
' fetches the matching list from the data layer straight away and throws if that fails.
' GenerateReport then creates the report over the fetched data and fills it with one twelve-column
' grid read from the same data. Because the filters are read-only, the grid always reflects the
' single fetch made at construction.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Elements
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.Reporting.Constants
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Reports.DispatchLoad.Excel

	Public Class Report
		Implements IReport

		Private _report As RalnoRoReport

		''' <summary>
		''' The numeric and date filters are nullable, so any of them may be Nothing, and each is
		''' passed to the fetch as is.
		''' </summary>
		Private ReadOnly _dispatchLoadNo As Integer?
		Private ReadOnly _filterDispatchLoadStatusID As Integer?
		Private ReadOnly _loadTypeID As Integer?
		Private ReadOnly _haulierID As Integer?
		Private ReadOnly _dateFrom As Date?
		Private ReadOnly _dateTo As Date?
		''' <summary>
		''' Unlike the other filters this is a plain Boolean, so the fetch always receives True or
		''' False for it.
		''' </summary>
		Private ReadOnly _isChargeable As Boolean
		Private ReadOnly _dispatchLoad_ListCacheItem As CacheItem
		Public ReadOnly Property DocumentFileName As String = "Dispatch Loads Report" Implements IReport.DocumentFileName

		Public Sub New(ByVal DispatchLoadNo As Integer?, ByVal FilterDispatchLoadStatusID As Integer?, ByVal LoadTypeID As Integer?, ByVal HaulierID As Integer?, ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal IsChargeable As Boolean)

			_dispatchLoadNo = DispatchLoadNo
			_filterDispatchLoadStatusID = FilterDispatchLoadStatusID
			_loadTypeID = LoadTypeID
			_haulierID = HaulierID
			_dateFrom = DateFrom
			_dateTo = DateTo
			_isChargeable = IsChargeable
			' Get takes its arguments in a different order from this constructor: haulier, load
			' type, both dates, status, load number, then the chargeable flag. Swapping two
			' Integer? arguments here would still compile, so check the order whenever either
			' signature changes.
			_dispatchLoad_ListCacheItem = APSV.DataLayer.DispatchLoad_List.Get(_haulierID, _loadTypeID, _dateFrom, _dateTo, _filterDispatchLoadStatusID, _dispatchLoadNo, _isChargeable)

			' An unsuccessful fetch becomes a CacheItemException here, so callers learn of it when
			' constructing the report and GenerateReport never works on failed data.
			If Not _dispatchLoad_ListCacheItem.Success Then Throw New CacheItemException(_dispatchLoad_ListCacheItem)

		End Sub

		Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

			' Assigned first because the grid method uses _report.PageType and adds its section to
			' _report. A second call builds a fresh report.
			_report = New RalnoRoReport(PageTypes.A4_Landscape, _dispatchLoad_ListCacheItem.Data)
			DispatchLoad_ListGrid()
			Return _report

		End Function

		'	dispatchload_list
		Private Sub DispatchLoad_ListGrid()
			Dim _dispatchLoad_ListGrid As New GridSection(_report.PageType, _dispatchLoad_ListCacheItem.Data, AbstractBorderType.All, False, fontSize:=8)
			' Shows the text field for the load reference, not the numeric load number used as a
			' filter.
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.DISPATCHLOADNOTEXT, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Dispatch Load Ref", width:=90) 'dispatchloadno
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.LOADTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Load Type", width:=90) 'loadtypename
			' This pattern shows only the date, as day, short month name and four-digit year.
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.DISPATCHDATE, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleCenter, caption:="Dispatch Date", format:="{0:dd MMM yyyy}", width:=90) 'dispatchdate
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.HAULIERNAME, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Haulier", width:=150) 'haliername
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.HAULIERBOOKINGREF, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Hauiler Booking Ref", width:=90) 'hauierbookingref
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.DRIVERNAME, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Driver", width:=150)
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.VEHICLEREG, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Vehicle Reg", width:=90) 'vehiclereg
			' A checkbox column. The vbCrLf in the caption puts the header on two lines.
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.ISCHARGEABLE, ColumnType.CheckboxColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleCenter, caption:="Transport" & vbCrLf & "Chargeable?", width:=60) 'ischargeable
			' With n0, a count of 1234 shows as 1,234 in an English culture, with no decimals.
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.DISPATCHPALLETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleRight, caption:="No Of" & vbCrLf & "Dispatch Pallets", format:="{0:n0}", width:=60) 'dispatch pallet count
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.DISPATCHTOCLIENTNAMETEXT, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Dispatch To Client", width:=150) 'dispatchtoclientnametext
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.DISPATCHTOSHORTADDRESS, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Dispatch Address", width:=150) 'dispatchtoaddress
			_dispatchLoad_ListGrid.AddColumn(DispatchLoad_List.Fields.DISPATCHLOADSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, alignment:=AlignmentH.MiddleLeft, caption:="Status", width:=90) 'dispatchloadstatusname

			' This is the report's only section: twelve columns whose widths add up to 1260.
			_report.AddSection(_dispatchLoad_ListGrid)
		End Sub

	End Class

End Namespace
