' Builds an A4 landscape grid report of confirmed foreign assets on sales order lines, filtered by
' seven optional criteria. The constructor fetches the filtered list once through the data layer
' and throws if that fetch fails, so any constructed instance holds successful data.
' GenerateReport then creates a report over that data and fills it with one grid section of
' eighteen columns. Calls must run in order: constructor, then GenerateReport, because the grid
' method reads the report object that GenerateReport assigns first.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Reports.SalesOrderLine_ForeignAssetConfirmedBreakdown.Excel
	Public Class Report
		Implements Interfaces.IReport

		''' <summary>
		''' Nothing until GenerateReport assigns it; the grid method adds its section to whatever
		''' object this holds at that moment.
		''' </summary>
		Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

#Region "Properties"
		''' <summary>
		''' Filter values are captured here and read only by the data layer call in the constructor,
		''' never after it.
		''' </summary>
		Private ReadOnly _originatorClientID As Integer?
		Private ReadOnly _consignmentClientID As Integer?
		Private ReadOnly _foreignAssetStatusID As Integer?
		Private ReadOnly _salesOrderID As Integer?
		Private ReadOnly _assetTypeID As Integer?
		Private ReadOnly _assetSerialNo As String
		Private ReadOnly _locationID As Integer?

		''' <summary>
		''' Result of the single fetch; both the report and its grid bind to its Data, so every
		''' GenerateReport call renders the same rows without querying again.
		''' </summary>
		Private ReadOnly _salesOrderLine_ForeignAssetConfirmedListCacheItem As DAL.Framework.CacheItem

		''' <summary>
		''' Fixed name, identical for every filter combination.
		''' </summary>
		Public ReadOnly Property DocumentFileName As String = "Foreign Assets (Confirmed) Breakdown Report" Implements Interfaces.IReport.DocumentFileName
#End Region

#Region "New"
		''' <summary>
		''' Each filter is stored and forwarded exactly as given, including Nothing.
		''' </summary>
		Public Sub New(
			OriginatorClientID As Integer?,
			ConsignmentClientID As Integer?,
			ForeignAssetStatusID As Integer?,
			SalesOrderID As Integer?,
			AssetTypeID As Integer?,
			AssetSerialNo As String,
			LocationID As Integer?
			)
			_originatorClientID = OriginatorClientID
			_consignmentClientID = ConsignmentClientID
			_foreignAssetStatusID = ForeignAssetStatusID
			_salesOrderID = SalesOrderID
			_assetTypeID = AssetTypeID
			_assetSerialNo = AssetSerialNo
			_locationID = LocationID

			' The argument order here differs from the constructor's parameter order (serial
			' number, type, consignment, location, originator, sales order, status), so any change
			' must keep it matching the Get signature.
			_salesOrderLine_ForeignAssetConfirmedListCacheItem = Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.Get(_assetSerialNo, _assetTypeID, _consignmentClientID, _locationID, _originatorClientID, _salesOrderID, _foreignAssetStatusID)

			' A failed fetch aborts construction by throwing with the cache item attached, so
			' callers never receive an instance with unusable data.
			If _salesOrderLine_ForeignAssetConfirmedListCacheItem.Success = False Then Throw New Structures.CacheItemException(_salesOrderLine_ForeignAssetConfirmedListCacheItem, False, False)

		End Sub
#End Region

#Region "GenerateReport"
		''' <summary>
		''' Each call replaces the previous report object, so repeated calls return separate reports
		''' built from the same cached rows.
		''' </summary>
		Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements Interfaces.IReport.GenerateReport

			' The page type chosen here is the one the grid later reads from _report.PageType, so
			' changing it here also changes the grid layout.
			_report = New RalnoRo.Reporting.Rendering.RalnoRoReport(Constants.PageTypes.A4_Landscape, _salesOrderLine_ForeignAssetConfirmedListCacheItem.Data)

			' Must follow the assignment above, since the grid method dereferences _report.
			SalesOrderLine_ForeignAssetConfirmedListGrid()

			Return _report

		End Function
#End Region

#Region "SalesOrderLine_ForeignAssetConfirmedListGrid"
		Private Sub SalesOrderLine_ForeignAssetConfirmedListGrid()

			' The grid binds to the same Data as the report and draws horizontal lines between
			' rows.
			Dim _Grid As New Sections.GridSection(_report.PageType, _salesOrderLine_ForeignAssetConfirmedListCacheItem.Data, Constants.AbstractBorderType.HorizontalLines, False, 8)

			' Columns appear in the order added; the widths below sum to 2040, so adding or
			' widening a column changes the total the page must fit.
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.ASSETSERIALNO, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Serial No", width:=90, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.LOCATIONNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Location", width:=90, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			' vbCrLf splits the header caption over two lines.
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.FOREIGNASSETSTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Foreign Asset" & vbCrLf & "Status", width:=150, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			' The composite format renders a two-digit day, abbreviated month name, four-digit
			' year and 24-hour time.
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.FOREIGNASSETORIGINATORCLIENTEMAILSENTDATETIME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Email Sent" & vbCrLf & "Date/Time", width:=90, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, format:="{0:dd MMM yyyy HH:mm}")
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.CONSIGNMENTCLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Consignment" & vbCrLf & "Client", width:=150, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			' With f0, a value of 1234.0 is shown as "1234": no decimals and no grouping
			' separator.
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.SALESORDERNO, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, caption:="Consignment" & vbCrLf & "Order No", width:=60, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleRight, format:="{0:f0}")
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.ORIGINATORCLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Originator", width:=150, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			' Date-only pattern, so any time component is dropped from the display.
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.COMPOSITEDELIVERYDATE, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Arrival" & vbCrLf & "Date", width:=90, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, format:="{0:dd MMM yyyy}")
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.ASSETTYPENAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Asset Type", width:=90, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.ASSETMODELNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Model", width:=150, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.MANUFACTURERNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Manufacturer", width:=150, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.MODULESERIALNO, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Module" & vbCrLf & "Serial No", width:=120, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.BADGECLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Badge", width:=150, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.LABELCLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Label", width:=150, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.MANUFACTURERSERIALNO, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Manufacturer" & vbCrLf & "Serial / GUID", width:=120, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft)
			' f0 shows a year as plain digits without a thousands separator.
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.MANUFACTUREYEAR, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, caption:="Manufacture Year", width:=60, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleRight, format:="{0:f0}")
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.DISPATCHAPPROVEDDATETIME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Dispatch" & vbCrLf & "Approved Date/Time", width:=90, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, format:="{0:dd MMM yyyy HH:mm}")
			_Grid.AddColumn(SalesOrderLine_ForeignAssetConfirmedList.Fields.DESTRUCTIONAPPROVEDDATETIME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, caption:="Destruction" & vbCrLf & "Approved Date/Time", width:=90, alignment:=RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, format:="{0:dd MMM yyyy HH:mm}")


			' This grid is the only section added, followed by a short spacer.
			_report.AddSection(_Grid, Constants.SpacerType.Short)

		End Sub
#End Region

	End Class
End Namespace
