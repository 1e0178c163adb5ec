' Builds a dispatches report: one row per dispatch order, filtered by dispatched date range,
' consignment client and whether a load order has non-zero transport cost. The data is fetched
' once in the constructor, which throws if the fetch fails. GenerateReport wraps that data in an
' A4 landscape report and adds one grid. In the grid, counts of assets and pallets are summed and
' a transport-cost flag is shown as a checkbox.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Namespace Global.GALROREN.Common.Reports.DispatchOrder_DispatchOrder.Excel

    Public Class Report
        Implements IReport

        Private _report As RalnoRoReport

        Private ReadOnly _dispatchedDateFrom As Date?
        Private ReadOnly _dispatchedDateTo As Date?
        Private ReadOnly _consignmentClientID As Integer?
        ''' <summary>
        ''' Not nullable, unlike the other filters, so a true or false value is always sent to the
        ''' data layer.
        ''' </summary>
        Private ReadOnly _hasNonZeroTransportCostDispatchLoadOrder As Boolean
        Private ReadOnly _dispatchOrder_DispatchListCacheItem As DAL.Framework.CacheItem

        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

        Public Sub New(
  DispatchedDateFrom as Date?,
  DispatchedDateTo as Date?,
  ConsignmentClientID as Integer?,
  HasNonZeroTransportCostDispatchLoadOrder As Boolean
  )

            ' Every instance uses this fixed file name; no caller value is taken.
            _DocumentFileName = "Dispatches Report"
            _dispatchedDateFrom = DispatchedDateFrom
            _dispatchedDateTo = DispatchedDateTo
            _consignmentClientID = ConsignmentClientID
            _hasNonZeroTransportCostDispatchLoadOrder = HasNonZeroTransportCostDispatchLoadOrder

            ' The arguments are passed in the same order as the constructor parameters.
            _dispatchOrder_DispatchListCacheItem = APSV.DataLayer.DispatchOrder_DispatchList.Get(_dispatchedDateFrom, _dispatchedDateTo, _consignmentClientID,_hasNonZeroTransportCostDispatchLoadOrder)
            If Not _dispatchOrder_DispatchListCacheItem.Success Then
                Throw New CacheItemException(_dispatchOrder_DispatchListCacheItem)
            End If

        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

            ' Rebuilt on each call from the data cached at construction, without a second fetch.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _dispatchOrder_DispatchListCacheItem.Data)

            DispatchOrder_DispatchListGrid()

            Return _report

        End Function

        Private Sub DispatchOrder_DispatchListGrid()

            Dim gridSection As New GridSection(_report.PageType, _dispatchOrder_DispatchListCacheItem.Data, AbstractBorderType.All, , , ,,,,"Total")

            ' The first columns pass no width argument, unlike the flag, date and count columns.
            gridSection.AddColumn(DispatchOrder_DispatchList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextColumn, , , "Consignment Client")

            gridSection.AddColumn(DispatchOrder_DispatchList.Fields.DISPATCHTOCLIENTNAME, ColumnType.TextColumn, , , "Dispatch" & vbnewline & "To Client")

            gridSection.AddColumn(DispatchOrder_DispatchList.Fields.DISPATCHORDERNOTEXT, ColumnType.TextColumn, , , "Dispatch" & vbnewline & "Order No")

            ' The Boolean field renders as a centred checkbox 60 wide, with no summary.
            gridSection.AddColumn(DispatchOrder_DispatchList.Fields.HASNONZEROTRANSPORTCOSTDISPATCHLOADORDER, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Transport" & vbnewline & "Costs?", , ,60)

            gridSection.AddColumn(DispatchOrder_DispatchList.Fields.DISPATCHORDERTYPENAME, ColumnType.TextColumn, , , "Order" & vbnewline & "Type")

            gridSection.AddColumn(DispatchOrder_DispatchList.Fields.DISPATCHEDDATE, ColumnType.TextColumn, , AlignmentH.MiddleCenter, "Dispatch" & vbnewline & "Date",,,90,,,"{0:dd MMM yyyy}")

            ' A masked numeric column with a Sum summary, formatted with group separators and no
            ' decimals. For example, 1234 shows as 1,234 under a culture that uses commas.
            gridSection.AddColumn(DispatchOrder_DispatchList.Fields.SALESORDERLINECOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of Assets" & vbnewline & "Dispatched", , ,90, , ,"{0:n0}")

            ' The pallet count is summed the same way. It and the asset count are the only columns
            ' in this grid with a summary.
            gridSection.AddColumn(DispatchOrder_DispatchList.Fields.DISPATCHEDFROMSTOCKCAGESTOCKLOCATIONCOUNT, ColumnType.MaskedColumn, ColumnSummaryType.Sum, AlignmentH.MiddleRight, "No of Pallets" & vbnewline & "Dispatched", , ,90, , ,"{0:n0}")

            _report.AddSection(gridSection, SpacerType.Full)

        End Sub

    End Class

End Namespace
