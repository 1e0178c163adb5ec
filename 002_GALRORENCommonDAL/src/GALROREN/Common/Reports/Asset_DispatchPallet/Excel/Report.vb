' Produces a listing of the assets on a dispatch pallet as one grid. The constructor takes two
' optional stock location IDs, fetches the matching rows once and throws if the fetch reports
' failure. GenerateReport creates an A4 landscape report over those rows and then calls the grid
' builder. The builder needs that report already assigned, both for its page type and to add its
' fourteen-column grid.
Imports GALROREN.Common.DAL
Imports RalnoRo
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos.Asset_DispatchPalletList.Fields
Imports Constants = RalnoRo.Reporting.Constants
Imports GALROREN.Common.Reports.App.Reporting_Common
Imports GALROREN.Common.Reports.Asset_DispatchPallet.Excel

Namespace Global.GALROREN.Common.Reports.Asset_DispatchPallet.Excel
    Public Class Report
        Implements Reporting.Interfaces.IReport

        Public ReadOnly Property DocumentFileName As String Implements Reporting.Interfaces.IReport.DocumentFileName
        ''' <summary>
        ''' Assigned in GenerateReport before the grid builder reads it. Each GenerateReport call
        ''' replaces it with a fresh report over the same stored rows.
        ''' </summary>
        Dim _report As Reporting.Rendering.RalnoRoReport

        'Import Variables
        Private ReadOnly _dispatchPalletStockLocationID As Integer?
        ''' <summary>
        ''' Both location IDs may be Nothing, and they are forwarded as they are to the data-layer
        ''' Get.
        ''' </summary>
        Private ReadOnly _dispatchLayerStockLocationID As Integer?

        'Cache Items
        Private ReadOnly _asset_DispatchPalletListCacheItem As CacheItem

        Public Sub New(DispatchPalletStockLocationID As Integer?, DispatchLayerStockLocationID As Integer?)

            'Document Properties
            Me.DocumentFileName = "Dispatch Pallet Assets Report"

            'Report Parameters
            _dispatchPalletStockLocationID = DispatchPalletStockLocationID
            _dispatchLayerStockLocationID = DispatchLayerStockLocationID
            ' Get receives the layer ID first and the pallet ID second, the reverse of the
            ' constructor's order. Both are Integer?, so exchanging them would compile without any
            ' warning.
            _asset_DispatchPalletListCacheItem = GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.Get(_dispatchLayerStockLocationID, _dispatchPalletStockLocationID)
            If Not _asset_DispatchPalletListCacheItem.Success Then
                ' Throwing here means no instance can exist without successfully fetched data. The
                ' exception carries the failed cache item.
                Throw New CacheItemException(_asset_DispatchPalletListCacheItem)
            End If

        End Sub

        Public Function GenerateReport() As Reporting.Rendering.RalnoRoReport Implements Reporting.Interfaces.IReport.GenerateReport
            _report = New Reporting.Rendering.RalnoRoReport(Constants.PageTypes.A4_Landscape, _asset_DispatchPalletListCacheItem.Data)
            ' Order matters here: calling this before _report is set would dereference Nothing
            ' inside the builder.
            Me.Asset_DispatchPalletListGrid()
            Return _report
        End Function

        ''' <summary>
        ''' Columns appear left to right in the order of the AddColumn calls. None of them requests
        ''' a summary, although the grid carries a Total label.
        ''' </summary>
        Private Sub Asset_DispatchPalletListGrid()

            'Sections 
            Dim grid = New Reporting.Sections.GridSection(_report.PageType, _asset_DispatchPalletListCacheItem.Data, borders:=Constants.AbstractBorderType.HorizontalLines, showAlternateLineShading:=False, headerFontSize:=8, aggregateLeftHandSideText:="Total", keepTogether:=Nothing)

            'Columns
            grid.AddColumn(DISPATCHLAYERSTOCKLOCATIONNO, Constants.ColumnType.MaskedColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleCenter, "Layer", width:=60, format:="{0:f0}")
            grid.AddColumn(ASSETSERIALNO, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Serial No", width:=120)
            grid.AddColumn(CONSIGNMENTCLIENTNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Consignment" & vbCrLf & "Client", width:=120)
            ' The order-number columns, like Layer, are masked columns with the {0:f0} format.
            ' That format is fixed-point with no decimals and no group separators, so 1234 prints
            ' as 1234. Their vbCrLf headers wrap over two lines to fit the narrow width of 60.
            grid.AddColumn(SALESORDERNO, Constants.ColumnType.MaskedColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleCenter, "Consignment" & vbCrLf & "Order No", width:=60, format:="{0:f0}")
            grid.AddColumn(DISPATCHORDERNO, Constants.ColumnType.MaskedColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleCenter, "Dispatch" & vbCrLf & "Order No", width:=60, format:="{0:f0}")
            grid.AddColumn(OWNERCLIENTNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Owner", width:=200)
            grid.AddColumn(SERVICECONTRACTNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Service Contract", width:=160)
            grid.AddColumn(ASSETTYPENAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Asset Type", width:=160)
            grid.AddColumn(ASSETMODELNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Model", width:=120)
            grid.AddColumn(MODELGROUPNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Model" & vbCrLf & "Group", width:=160)
            grid.AddColumn(RETURNREASONNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Return Reason", width:=160)
            ' Text columns are left-aligned, while the numeric masked columns above are centred.
            grid.AddColumn(CRITICALFAILURECATEGORYNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Critical Failure Category", width:=160)
            grid.AddColumn(ASSETSTATUSNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Asset Status", width:=140)
            grid.AddColumn(DISPATCHAPPROVEDSTATUSNAME, Constants.ColumnType.TextColumn, Constants.ColumnSummaryType.None, Constants.AlignmentH.MiddleLeft, "Dispatch Status", width:=140)

            ' Adds the grid as the report's only section, once all fourteen columns are in place.
            _report.AddSection(grid, Constants.SpacerType.Full)

        End Sub

    End Class
End Namespace
