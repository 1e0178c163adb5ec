' Builds a printable dispatch order report from two cached data sets: the single dispatch order
' row and the sales order lines dispatched with it. The constructor loads and checks both cache
' items and throws if a lookup fails, so report generation can rely on the data being present.
' GenerateReport creates a new report on the dispatch order data, then appends the header and
' footer, a details list and a grid of lines. The section helpers all write into the shared
' _report field, so they only work after GenerateReport has assigned it.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.DispatchOrder.Custom
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Replaced with a new report on every GenerateReport call; the section helpers read it for
        ''' its page type and add their sections to it.
        ''' </summary>
        Private _report As RalnoRoReport

        Private ReadOnly _reportTitle As String
        Private ReadOnly _dispatchOrderID As Integer
        ''' <summary>
        ''' Holds the dispatch order row, checked in the constructor to be a single row.
        ''' </summary>
        Private ReadOnly _dispatchOrderCacheItem As CacheItem
        Private ReadOnly _salesOrderLine_ByDispatchOrderIDCacheItem As CacheItem


        Public Sub New(ByVal dispatchOrderID As Integer)
            _dispatchOrderID = dispatchOrderID

            _dispatchOrderCacheItem = GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.Get(dispatchOrderID)

            ' A failed lookup and a result that is not a single row both throw, which makes the
            ' Rows(0) read below valid.
            If Not _dispatchOrderCacheItem.Success Then Throw New CacheItemException(_dispatchOrderCacheItem)
            If Not _dispatchOrderCacheItem.IsSingleRow Then Throw New CacheItemException(_dispatchOrderCacheItem, True)

            _salesOrderLine_ByDispatchOrderIDCacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.Get(dispatchOrderID:=dispatchOrderID)

            ' Only success is checked here, so a dispatch order with no sales order lines still
            ' builds a report.
            If Not _salesOrderLine_ByDispatchOrderIDCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_ByDispatchOrderIDCacheItem)

            _reportTitle = "Dispatch Order"

            ' A dispatch order number text of "DO-7" gives "DO-7 - Dispatch Order".
            DocumentFileName = $"{_dispatchOrderCacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.DISPATCHORDERNOTEXT)} - {_reportTitle}"
        End Sub

        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' The dispatch order table is the report's main data source; the grid below takes its
            ' own data source.
            _report = New RalnoRoReport(pageType:=PageTypes.A4_Portrait, mainDataSource:=_dispatchOrderCacheItem.Data)

            ' The sections are added in this order: header and footer, then the details list, then
            ' the grid.
            HeaderFooterSection()
            DispatchOrder_DetailsSection()
            SalesOrderLine_ByDispatchOrderIDGrid()

            Return _report
        End Function

        Private Sub HeaderFooterSection()
            _report.AddHeaderSection(headerProperties:=CustomCommon.StandardHeader(titleText:=_reportTitle))
            _report.AddFooterSection(footerProperties:=Common.GenericFooter())
        End Sub

        Private Sub DispatchOrder_DetailsSection()
            ' The list takes the report's page type so its layout matches the page, and reads its
            ' values from the dispatch order row.
            With New ListSection(pageType:=_report.PageType, dataSource:=_dispatchOrderCacheItem.Data, fontSize:=8)
                With .NewColumn(dataWidth:=120, captionWidth:=0, topOffset:=30)
                    .AddItem("Consignment Client:", GALROREN.Common.DAL.Silos.DispatchOrder.Fields.CONSIGNMENTCLIENTNAME, Nothing, Nothing, "{0:dd MMM yyyy}")
                    .AddItem(caption:="Dispatch to Client:", field:=GALROREN.Common.DAL.Silos.DispatchOrder.Fields.DISPATCHTOCLIENTNAME)
                    .AddItem(caption:="Dispatch to Address:", field:=GALROREN.Common.DAL.Silos.DispatchOrder.Fields.DISPATCHTOFULLADDRESS)
                    .AddItem(caption:="Dispatch Order No:", field:=GALROREN.Common.DAL.Silos.DispatchOrder.Fields.DISPATCHORDERNOTEXT)
                End With

                _report.AddSection(section:= .ToSection(), spacerType:=SpacerType.Full)
            End With
        End Sub

        Private Sub SalesOrderLine_ByDispatchOrderIDGrid()
            ' The grid is bound to the sales order line table loaded in the constructor.
            With New GridSection(pageType:=_report.PageType, dataSource:=_salesOrderLine_ByDispatchOrderIDCacheItem.Data, fontSize:=8)

                ' Only the serial number column is given a fixed width; the other columns are
                ' given none.
                .AddColumn(field:=SalesOrderLine_ByDispatchOrderID.Fields.ASSETSERIALNO, columnType:=ColumnType.TextColumn, caption:="Serial No", width:=120)
                .AddColumn(field:=SalesOrderLine_ByDispatchOrderID.Fields.ASSETTYPENAME, columnType:=ColumnType.TextColumn, caption:="Asset Type")
                .AddColumn(field:=SalesOrderLine_ByDispatchOrderID.Fields.ASSETMODELNAME, columnType:=ColumnType.TextColumn, caption:="Model")
                .AddColumn(field:=SalesOrderLine_ByDispatchOrderID.Fields.DISPATCHLAYERSTOCKLOCATIONFULLNAME, columnType:=ColumnType.TextColumn, caption:="Dispatch Pallet")

                _report.AddSection(section:= .ToSection(), spacerType:=SpacerType.Full)
            End With


        End Sub

    End Class
End Namespace
