' Builds a landscape grid report of the dispatch orders that match a set of filter values. The
' constructor stores the filters and fetches the matching rows once through
' APSV.DataLayer.DispatchOrder_List.Get, throwing CacheItemException if the fetch fails, so any
' instance that exists already holds its data. GenerateReport then creates the report over that
' data table and calls DispatchOrder_ListGrid to add the one grid section. Each GenerateReport
' call builds a new report from the same fetched rows, and the file name stays fixed whatever the
' filters are.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos.DispatchOrder_List
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.DispatchOrder.Excel

    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Set only in GenerateReport. DispatchOrder_ListGrid reads it, so the grid must never be
        ''' built before the report object exists.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _filterDispatchOrderStatusID As Integer?
        Private ReadOnly _dispatchOrderNo As Integer?
        Private ReadOnly _dispatchOrderPriorityID As Integer?
        Private ReadOnly _dispatchOrderTypeID As Integer?
        Private ReadOnly _isSpecifiedSerialNo As Boolean
        Private ReadOnly _isNotSpecifiedSerialNo As Boolean
        Private ReadOnly _consignmentClientID As Integer?
        Private ReadOnly _ownerClientID As Integer?
        Private ReadOnly _dispatchToClientID As Integer?
        Private ReadOnly _clientPORef As String
        Private ReadOnly _isRepatriation As Boolean
        Private ReadOnly _hasNonZeroTransportCostDispatchLoadOrder As Boolean
        Private ReadOnly _orderDateFrom As Date?
        Private ReadOnly _orderDateTo As Date?
        ''' <summary>
        ''' Filled once in the constructor. Both the report and its grid section read its Data
        ''' table.
        ''' </summary>
        Private ReadOnly _dispatchOrder_ListCacheItem As Framework.CacheItem
        Public ReadOnly Property DocumentFileName As String = "Dispatch Orders Report" Implements IReport.DocumentFileName

        Public Sub New(ByVal FilterDispatchOrderStatusID As Integer?, ByVal DispatchOrderNo As Integer?, ByVal DispatchOrderPriorityID As Integer?, ByVal DispatchOrderTypeID As Integer?, ByVal IsSpecifiedSerialNo As Boolean, ByVal IsNotSpecifiedSerialNo As Boolean, ByVal ConsignmentClientID As Integer?, ByVal OwnerClientID As Integer?, ByVal DispatchToClientID As Integer?, ByVal ClientPORef As String, ByVal IsRepatriation As Boolean, ByVal HasNonZeroTransportCostDispatchLoadOrder As Boolean, ByVal OrderDateFrom As Date?, ByVal OrderDateTo As Date?)

            _filterDispatchOrderStatusID = FilterDispatchOrderStatusID
            _dispatchOrderNo = DispatchOrderNo
            _dispatchOrderPriorityID = DispatchOrderPriorityID
            _dispatchOrderTypeID = DispatchOrderTypeID
            _isSpecifiedSerialNo = IsSpecifiedSerialNo
            _isNotSpecifiedSerialNo = IsNotSpecifiedSerialNo
            _consignmentClientID = ConsignmentClientID
            _ownerClientID = OwnerClientID
            _dispatchToClientID = DispatchToClientID
            _clientPORef = ClientPORef
            _isRepatriation = IsRepatriation
            _hasNonZeroTransportCostDispatchLoadOrder = HasNonZeroTransportCostDispatchLoadOrder
            _orderDateFrom = OrderDateFrom
            _orderDateTo = OrderDateTo

            ' The arguments follow Get's parameter order, not the constructor's. Several share a
            ' type (Integer?, Boolean), so a swapped pair still compiles and quietly applies the
            ' wrong filter. Keep this order when editing.
            _dispatchOrder_ListCacheItem = APSV.DataLayer.DispatchOrder_List.Get(_clientPORef, _dispatchOrderNo, _dispatchToClientID, _dispatchOrderTypeID, _orderDateFrom, _orderDateTo, _consignmentClientID, _filterDispatchOrderStatusID, _isSpecifiedSerialNo, _isNotSpecifiedSerialNo, _dispatchOrderPriorityID, _isRepatriation, _ownerClientID, _hasNonZeroTransportCostDispatchLoadOrder)

            ' A failed fetch stops construction here, so GenerateReport never runs over a missing
            ' table.
            If _dispatchOrder_ListCacheItem.Success = False Then
                Throw New CacheItemException(_dispatchOrder_ListCacheItem)
            End If

        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

            ' The page type chosen here is read back through _report.PageType when the grid is
            ' built.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _dispatchOrder_ListCacheItem.Data)

            ' This must follow the assignment above, because the grid uses _report for its page
            ' type and as the target of AddSection.
            DispatchOrder_ListGrid()

            Return _report

        End Function

        Private Sub DispatchOrder_ListGrid()

            ' Passing _report.PageType ties the grid layout to the A4 landscape page set in
            ' GenerateReport.
            Dim listSection As New GridSection(_report.PageType, _dispatchOrder_ListCacheItem.Data)

            With listSection

                ' Columns appear in the order they are added, and vbCrLf splits a header over two
                ' lines. Arguments are positional: the header text, width and optional format
                ' string sit at fixed slots, and empty slots take the method's defaults. Keep the
                ' commas intact when editing.
                .AddColumn(Fields.DISPATCHORDERNOTEXT, ColumnType.TextColumn,,, "Dispatch" & vbCrLf & "Order No", , , 80)
                ' The composite format shows a two-digit day, abbreviated month, four-digit year
                ' and 24-hour time.
                .AddColumn(Fields.ORDERDATETIME, ColumnType.TextColumn, , AlignmentH.MiddleCenter, "Order Date/Time", , , 100, , , "{0:dd MMM yyyy HH:mm}")
                .AddColumn(Fields.PRIORITYNAME, ColumnType.TextColumn,,, "Pick Priority", , , 100)
                ' Boolean fields are drawn as checkboxes rather than as text.
                .AddColumn(Fields.ISREPATRIATION, ColumnType.CheckboxColumn, , AlignmentH.MiddleCenter, "Repatriation?", , , 90)
                .AddColumn(Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextColumn,,, "Consignment" & vbCrLf & "Client", , , 100)
                .AddColumn(Fields.OWNERCLIENTNAME, ColumnType.TextColumn,,, "Owner", , , 120)
                .AddColumn(Fields.DISPATCHTOCLIENTNAME, ColumnType.TextColumn,,, "Dispatch" & vbCrLf & "To Client", , , 100)
                .AddColumn(Fields.DISPATCHTOFULLADDRESS, ColumnType.TextColumn,,, "Dispatch" & vbCrLf & "To Address", , , 150)
                .AddColumn(Fields.DISPATCHORDERTYPENAME, ColumnType.TextColumn,,, "Order Type", , , 80)
                .AddColumn(Fields.ISSPECIFIEDSERIALNO, ColumnType.CheckboxColumn, , AlignmentH.MiddleCenter, "Specified" & vbCrLf & "Serial No?", , , 60)
                .AddColumn(Fields.CLIENTPOREF, ColumnType.TextColumn,,, "Client" & vbCrLf & "PO Ref", , , 90)
                .AddColumn(Fields.HASNONZEROTRANSPORTCOSTDISPATCHLOADORDER, ColumnType.CheckboxColumn, , AlignmentH.MiddleCenter, "Transport" & vbCrLf & "Costs?", , , 60)
                .AddColumn(Fields.AVAILABLETOPROCESSDATETIME, ColumnType.TextColumn, , AlignmentH.MiddleCenter, "Available To Pick" & vbCrLf & "Date/Time", , , 120, , , "{0:dd MMM yyyy HH:mm}")
                ' Unlike the other date columns, this one drops the time part.
                .AddColumn(Fields.PICKINGCOMPLETEDATE, ColumnType.TextColumn, , AlignmentH.MiddleCenter, "Picking Complete" & vbCrLf & "Date", , , 120, , , "{0:dd MMM yyyy}")
                .AddColumn(Fields.LASTDISPATCHEDDATETIME, ColumnType.TextColumn, , AlignmentH.MiddleCenter, "Last Dispatched" & vbCrLf & "Date/Time", , , 120, , , "{0:dd MMM yyyy HH:mm}")
                ' These four count columns are summed in the grid summary. "{0:n0}" groups
                ' thousands with no decimals, so 1234 shows as "1,234" (the separator depends on
                ' the culture).
                .AddColumn(Fields.MAXASSETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "Max No" & vbCrLf & "of Assets", , , 60, , , "{0:n0}")
                .AddColumn(Fields.TOTALASSETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of Assets" & vbCrLf & "Assigned", , , 60, , , "{0:n0}")
                .AddColumn(Fields.DISPATCHEDASSETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of Assets" & vbCrLf & "Dispatched", , , 70, , , "{0:n0}")
                .AddColumn(Fields.STOCKLOCATION_DISPATCHPALLETCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of" & vbCrLf & "Pallets", , , 60, , , "{0:n0}")
                .AddColumn(Fields.DISPATCHORDERSTATUSNAME, ColumnType.TextColumn,,, "Status", , , 80)

            End With

            ' Adds the finished grid to the report with a full spacer.
            _report.AddSection(listSection, SpacerType.Full)

        End Sub

    End Class

End Namespace
