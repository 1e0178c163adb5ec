' Builds a landscape A4 grid report listing sales order lines, exposed through the RalnoRo IReport
' interface. The constructor stores four optional filters and fetches the line data at once. If
' that fetch did not succeed it throws, so any constructed instance holds a successful cache item.
' GenerateReport then creates a new report bound to that data and calls SalesOrderLine_ListGrid,
' which defines one grid section over the same Data and appends it. _report is assigned in
' GenerateReport before the grid method reads it, so the grid method depends on that order.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Reports.SalesOrder_Confirmation.Excel
	Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Attributes"
		''' <summary>
		''' Nothing until GenerateReport runs; each call replaces it with a new report, so sections
		''' from an earlier call are not carried over.
		''' </summary>
		Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
		''' <summary>
		''' These nullable filters are used only for the data query in the constructor and are
		''' passed to Get exactly as given, including Nothing.
		''' </summary>
		Private ReadOnly _filterAssetMatchTypeID As Integer?
		Private ReadOnly _assetStatusID As Integer?
		Private ReadOnly _originalServiceContractID As Integer?
		Private ReadOnly _salesOrderID As Integer?

		''' <summary>
		''' Holds the fetched line data; its Data backs both the report and the grid, and its
		''' Success is checked once, in the constructor.
		''' </summary>
		Private ReadOnly _salesOrderLine_ListCacheItem As GALROREN.Common.DAL.Framework.CacheItem
#End Region

#Region "Properties"
		''' <summary>
		''' Read-only auto-property, assigned only in the constructor and returned unchanged through
		''' the interface.
		''' </summary>
		Public ReadOnly Property DocumentFileName() As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName
#End Region

#Region "Constructors"
		''' <summary>
		''' Parameter order here differs from the argument order of the Get call below (sales order
		''' first there), so match arguments by name when editing either.
		''' </summary>
		Public Sub New(ByVal documentFileName As String, ByVal FilterAssetMatchTypeID As Integer?, ByVal AssetStatusID As Integer?, ByVal OriginalServiceContractID As Integer?, ByVal SalesOrderID As Integer?)
			Me.DocumentFileName = documentFileName

			Me._filterAssetMatchTypeID = FilterAssetMatchTypeID
			Me._assetStatusID = AssetStatusID
			Me._originalServiceContractID = OriginalServiceContractID
			Me._salesOrderID = SalesOrderID

			'Retrieve the line data
			Me._salesOrderLine_ListCacheItem = Helpers.APSV.DataLayer.SalesOrderLine_List.Get(_salesOrderID, _assetStatusID, _filterAssetMatchTypeID, _originalServiceContractID, Nothing)

			'If the line data failed, throw -> no need for any more checks or validations
			If Not _salesOrderLine_ListCacheItem.Success Then
				' Aborts construction, so no Report object exists with failed data; the failed
				' cache item is handed to the exception for the caller to inspect.
				Throw New GALROREN.Common.Structures.CacheItemException(_salesOrderLine_ListCacheItem, False, False)
			End If
		End Sub

#End Region

#Region "Methods"
		Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
			' The page type chosen here is read back by the grid through _report.PageType, so
			' changing it here also changes the grid's page type.
			Me._report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, Me._salesOrderLine_ListCacheItem.Data)

			' Must come after the report is created above, because the grid method reads
			' _report.PageType and adds its section to _report.
			Me.SalesOrderLine_ListGrid()

			Return Me._report
		End Function

		Private Sub SalesOrderLine_ListGrid()
			' Grid over the same Data as the report, with borders on all sides; "Total" is
			' supplied as the aggregate left-hand text.
			Dim _salesOrderLine_ListGrid As New RalnoRo.Reporting.Sections.GridSection(Me._report.PageType, Me._salesOrderLine_ListCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.All, False, 8, False, aggregateLeftHandSideText:="Total")
			' Columns render in the order they are added; vbCrLf in a caption splits the header
			' over two lines, and width sets each column's width.
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.CONSIGNMENTCLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Consignment Client", width:=200)
			' MaskedColumn with "{0:f0}" uses .NET fixed-point formatting with zero decimals and
			' no group separators, so a value of 1234 shows as "1234".
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.SALESORDERNO, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Consignment" & vbCrLf & "Order No", width:=90, format:="{0:f0}")
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.ASSETSERIALNO, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Serial No", width:=120)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Stock Cage" & vbCrLf & "Ref & Layer", width:=200)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.SERVICECONTRACTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Current" & vbCrLf & "Service Contract", width:=300)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.ASSETMATCHTYPENAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Check In" & vbCrLf & "Status", width:=140)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.ASSETSTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Asset Status", width:=180)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.SALESORDERLINEINVOICESTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Invoicing Status", width:=160)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.TRACKINGCODE, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Tracking Code", width:=150)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.RETURNREASONNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Return Reason", width:=100)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.SUGGESTEDOWNERCLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Suggested" & vbCrLf & "Owner", width:=200)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.ORIGINALASSETTYPENAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Original" & vbCrLf & "Asset Type", width:=140)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.ORIGINALASSETMODELNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Original" & vbCrLf & "Model", width:=140)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.ORIGINALMANUFACTURERNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Original" & vbCrLf & "Manufacturer", width:=160)
			' Centred, with the same "{0:f0}" format, so a year such as 2015 prints as "2015"
			' rather than with decimals or a separator.
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.ORIGINALMANUFACTUREYEAR, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, "Original Year" & vbCrLf & "of Manufacture", width:=90, format:="{0:f0}")
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.ORIGINALSERVICECONTRACTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Original" & vbCrLf & "Service Contract", width:=300)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.MODULESERIALNO, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Module" & vbCrLf & "Serial No", width:=120)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.BADGECLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Badge", width:=160)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.LABELCLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Label", width:=160)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.MANUFACTURERSERIALNO, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Manufacturer" & vbCrLf & "Serial / GUID", width:=160)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.CLIENTPALLETREF, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Client" & vbCrLf & "Pallet Ref", width:=120)
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.DISPATCHORDERNOTEXT, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Dispatch" & vbCrLf & "Order No", width:=100)

			'Transfer Fields if needed - for transfer orders
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.TRANSFERTOSALESORDERNO, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Transfer To" & vbCrLf & "Consignment", width:=100, format:="{0:f0}")
			' The transfer columns are added unconditionally, so every report carries them whether
			' or not the order is a transfer order.
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.TRANSFERFROMSALESORDERNO, RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Transfer From" & vbCrLf & "Consignment", width:=100, format:="{0:f0}")
			_salesOrderLine_ListGrid.AddColumn(DAL.Silos.SalesOrderLine_List.Fields.TRANSFERFROMORIGINATORCLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.TextColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Transfer From" & vbCrLf & "Originator", width:=180)

			' The grid is the only section added; the Full spacer type is passed with it.
			Me._report.AddSection(_salesOrderLine_ListGrid, RalnoRo.Reporting.Constants.SpacerType.Full)
		End Sub
#End Region

	End Class
End Namespace
