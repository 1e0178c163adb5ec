' Builds a landscape A4 grid report of consignment orders from a filtered order list. The
' constructor stores the filter values, fetches the matching list at once through
' APSV.DataLayer.SalesOrder_List.Get, and throws if that fetch fails, so a Report never exists
' without data. GenerateReport then wraps the fetched data in a new RalnoRoReport and calls
' SalesOrder_ListGrid, which builds one grid of order columns over the same data and appends it as
' the report's section.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.SalesOrder.Excel
Public Class Report
    Implements IReport

    ''' <summary>
    ''' Stays Nothing until GenerateReport assigns it, and SalesOrder_ListGrid reads
    ''' _report.PageType, so the grid method must only run after that assignment.
    ''' </summary>
    Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

    ''' <summary>
    ''' The filter fields are read only once, in the constructor's call to SalesOrder_List.Get, and
    ''' are kept unchanged afterwards.
    ''' </summary>
    Private ReadOnly _dBSearchText As String
    Private ReadOnly _salesOrderLoadID As Integer?
    Private ReadOnly _filterSalesOrderStatusID As Integer?
    Private ReadOnly _consignmentClientID As Integer?
    Private ReadOnly _originatorClientID As Integer?
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _salesOrderTypeID As Integer?
    Private ReadOnly _clientInvoiceGroupTypeID As Integer?
    Private ReadOnly _clientInvoiceGroupID As Integer?
    Private ReadOnly _deliveryFromDate As Date?
    Private ReadOnly _deliveryToDate As Date?
    Private ReadOnly _isChargeable As Boolean

    ''' <summary>
    ''' Holds the fetched order list, and its Data feeds both the report and the grid, so both show
    ''' the same rows.
    ''' </summary>
    Private ReadOnly _salesOrder_ListCacheItem As CacheItem

    ''' <summary>
    ''' The file name is fixed and does not reflect the filters used.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Consignment Orders Report" Implements IReport.DocumentFileName

    Public Sub New(DBSearchText As String, SalesOrderLoadID As Integer?, FilterSalesOrderStatusID As Integer?, ConsignmentClientID As Integer?, OriginatorClientID As Integer?, LocationID As Integer?, SalesOrderTypeID As Integer?, ClientInvoiceGroupTypeID As Integer?, ClientInvoiceGroupID As Integer?, DeliveryFromDate As Date?, DeliveryToDate As Date?, IsChargeable As Boolean)
        _dBSearchText = DBSearchText
        _salesOrderLoadID = SalesOrderLoadID
        _filterSalesOrderStatusID = FilterSalesOrderStatusID
        _consignmentClientID = ConsignmentClientID
        _originatorClientID = OriginatorClientID
        _locationID = LocationID
        _salesOrderTypeID = SalesOrderTypeID
        _clientInvoiceGroupTypeID = ClientInvoiceGroupTypeID
        _clientInvoiceGroupID = ClientInvoiceGroupID
        _deliveryFromDate = DeliveryFromDate
        _deliveryToDate = DeliveryToDate
        _isChargeable = IsChargeable

        ' Get takes the filters in a different order from the constructor, starting with the two
        ' delivery dates, so a new filter must be placed by Get's order, not this one's.
        _salesOrder_ListCacheItem =
            APSV.DataLayer.SalesOrder_List.Get(_deliveryFromDate, _deliveryToDate, _consignmentClientID, _originatorClientID, _filterSalesOrderStatusID, _locationID, _dBSearchText, _isChargeable, _salesOrderTypeID, _salesOrderLoadID, _clientInvoiceGroupID, _clientInvoiceGroupTypeID)
        ' The exception carries the failed cache item, so construction stops here and
        ' GenerateReport is never reachable with a failed list.
        If Not _salesOrder_ListCacheItem.Success Then Throw New CacheItemException(_salesOrder_ListCacheItem, False, False)
    End Sub

    ''' <summary>
    ''' Each call builds a new report over the already fetched data, replacing any earlier one held
    ''' in _report; the data is not fetched again.
    ''' </summary>
    Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements IReport.GenerateReport
        ' The page type chosen here is reused by the grid through _report.PageType, so changing it
        ' also changes the grid layout.
        _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _salesOrder_ListCacheItem.Data)

        SalesOrder_ListGrid()

        Return _report
    End Function

#Region "Grid Sections"

    ''' <summary>
    ''' Columns appear in the order of the AddColumn calls, and headers split onto two lines where
    ''' vbCrLf is joined in. The format strings shape the values: "{0:f0}" prints 1234 as "1234"
    ''' with no separators, "{0:###,0.###}" prints 12345.6789 as "12,345.679" and 0 as "0", and
    ''' "{0:n0}" prints 1500 as "1,500", with separators set by the current culture. The third
    ''' argument is 0 for every column except the four pallet and asset counts, which pass 1.
    ''' </summary>
    Private Sub SalesOrder_ListGrid()
        Dim grid As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _salesOrder_ListCacheItem.Data, AbstractBorderType.HorizontalLines, False, 8, False)

        'Consignment Order
        grid.AddColumn(SalesOrder_List.Fields.SALESORDERNO, ColumnType.MaskedColumn, 0, AlignmentH.MiddleLeft, "Consignment" & vbCrLf & "Order No", , , 60, , , "{0:f0}")
        'Consignment Client
        grid.AddColumn(SalesOrder_List.Fields.CONSIGNMENTCLIENTNAME, , 0, AlignmentH.MiddleLeft, "Consignment" & vbCrLf & "Client", , , 150)
        'Originator
        grid.AddColumn(SalesOrder_List.Fields.ORIGINATORCLIENTNAME, , 0, AlignmentH.MiddleLeft, "Originator", , , 150)
        'Repat From
        grid.AddColumn(SalesOrder_List.Fields.REPATRIATEDFROMCLIENTNAME, , 0, AlignmentH.MiddleLeft, "Repatriated" & vbCrLf & "From Client", , , 150)
        'Delivery Location
        grid.AddColumn(SalesOrder_List.Fields.LOCATIONNAME, , 0, AlignmentH.MiddleLeft, "Delivery" & vbCrLf & "Location", , , 120)
        'Consignment Order Type
        grid.AddColumn(SalesOrder_List.Fields.SALESORDERTYPENAME, , 0, AlignmentH.MiddleLeft, "Consignment" & vbCrLf & "Order Type", , , 150)
        'Load No
        grid.AddColumn(SalesOrder_List.Fields.LOADNO, ColumnType.MaskedColumn, 0, AlignmentH.MiddleRight, "Load No", , , 60, , , "{0:f0}")
        'Transport Chargeable?
        grid.AddColumn(SalesOrder_List.Fields.ISCHARGEABLE, ColumnType.CheckboxColumn, 0, AlignmentH.MiddleCenter, "Transport" & vbCrLf & "Chargeable?", , , 90)
        'Order Date
        grid.AddColumn(SalesOrder_List.Fields.ORDERDATE, , 0, AlignmentH.MiddleCenter, "Order Date", , , 120, , , "{0:dd MMM yyyy}")
        'Scheduled Pickup Date
        grid.AddColumn(SalesOrder_List.Fields.SCHEDULEDCOLLECTIONDATE, , 0, AlignmentH.MiddleCenter, "Scheduled" & vbCrLf & "Pickup Date", , , 90, , , "{0:dd MMM yyyy}")
        'Arrival Date
        grid.AddColumn(SalesOrder_List.Fields.COMPOSITEDELIVERYDATE, , 0, AlignmentH.MiddleCenter, "Arrival Date", , , 90, , , "{0:dd MMM yyyy}")
        'Weighbridge Ticket
        grid.AddColumn(SalesOrder_List.Fields.WEIGHBRIDGETICKETNAME, , 0, AlignmentH.MiddleLeft, "Receipt" & vbCrLf & "Ref No", , , 120)
        'Unloaded Weight (kg)
        grid.AddColumn(SalesOrder_List.Fields.UNLOADEDWEIGHT, ColumnType.MaskedColumn, 0, AlignmentH.MiddleRight, "Unloaded" & vbCrLf & "Weight (kg)", , , 90, , , "{0:###,0.###}")
        'Invoice Requirement
        grid.AddColumn(SalesOrder_List.Fields.CLIENTINVOICEGROUPTYPENAME, , 0, AlignmentH.MiddleLeft, "Invoice" & vbCrLf & "Requirement", , , 90)
        'Invoice Group
        grid.AddColumn(SalesOrder_List.Fields.CLIENTINVOICEGROUPNAME, , 0, AlignmentH.MiddleLeft, "Invoice Group", , , 90)
        'Expected No of Pallets
        grid.AddColumn(SalesOrder_List.Fields.EXPECTEDPALLETCOUNT, ColumnType.MaskedColumn, 1, AlignmentH.MiddleRight, "Expected" & vbCrLf & "No of Pallets", , , 70, , , "{0:n0}")
        'No of Pallets
        grid.AddColumn(SalesOrder_List.Fields.DELIVERYPALLETCOUNT, ColumnType.MaskedColumn, 1, AlignmentH.MiddleRight, "No of" & vbCrLf & "Pallets", , , 60, , , "{0:n0}")
        'Assets Checked In
        grid.AddColumn(SalesOrder_List.Fields.SALESORDERLINECHECKEDINCOUNT, ColumnType.MaskedColumn, 1, AlignmentH.MiddleRight, "Checked" & vbCrLf & "In Assets", , , 60, , , "{0:n0}")
        'Original Expected No of Assets
        grid.AddColumn(SalesOrder_List.Fields.SALESORDERLINEALLORIGINALASSETCOUNT, ColumnType.MaskedColumn, 1, AlignmentH.MiddleRight, "Original" & vbCrLf & "Expected Assets", , , 60, , , "{0:n0}")
        'Non-Conforming?
        grid.AddColumn(SalesOrder_List.Fields.ISNONCONFORMING, ColumnType.CheckboxColumn, 0, AlignmentH.MiddleCenter, "Non-" & vbCrLf & "Conforming?", , , 90)
        'Order Notes
        grid.AddColumn(SalesOrder_List.Fields.SHORTORDERNOTES, , 0, AlignmentH.MiddleLeft, "Order Notes", , , 200)
        'Order Status
        grid.AddColumn(SalesOrder_List.Fields.SALESORDERSTATUSNAME, , 0, AlignmentH.MiddleLeft, "Order Status", , , 150)


        ' The grid is the only section added, so the rendered report holds this grid alone.
        _report.AddSection(grid, SpacerType.Full)
    End Sub

#End Region

End Class
End Namespace
