' Builds a single-grid spreadsheet report of the transfer lines for one sales order, optionally
' narrowed by asset type, under a file name the caller supplies. The constructor loads the rows
' through the data layer and throws a CacheItemException if that load reports failure, so
' GenerateReport can assume the loaded data is present. GenerateReport must create the report
' before calling the grid builder, because the builder reads the report's page type and appends
' its grid section to it. Each call builds a fresh report from the same loaded data.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common

Namespace Global.GALROREN.Common.Reports.SalesOrder_SalesOrderTransferLine.Excel
Public Class Report
  Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Private Fields "
  ''' <summary>
  ''' Nothing until GenerateReport runs; the grid builder dereferences it, so the builder must not
  ''' be called earlier.
  ''' </summary>
  Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
  Private ReadOnly _assetTypeID As Integer?
  Private ReadOnly _salesOrderID As Integer?
  Private ReadOnly _salesOrderTransferLine_ListCacheItem As GALROREN.Common.DAL.Framework.CacheItem

#End Region

#Region " RalnoRo.Reporting.Interfaces.IReport Implementation "
  Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#End Region

#Region " Constructors "
  Public Sub New(ByVal documentFileName As String, ByVal AssetTypeID As Integer?, ByVal SalesOrderID As Integer?)
    Me.DocumentFileName = documentFileName
    _assetTypeID = AssetTypeID
    _salesOrderID = SalesOrderID
    ' The sales order ID is passed before the asset type ID here, the reverse of the constructor's
    ' parameter order.
    _salesOrderTransferLine_ListCacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.Get(_salesOrderID, _assetTypeID)
    If (_salesOrderTransferLine_ListCacheItem.Success = False) Then
      Throw New Structures.CacheItemException(_salesOrderTransferLine_ListCacheItem, False, False)
    End If
  End Sub

#End Region

#Region " RalnoRo.Reporting.Interfaces.IReport Implementation "
  Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
    _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _salesOrderTransferLine_ListCacheItem.Data)

    SalesOrderTransferLine_ListGrid()

    Return _report
  End Function

#End Region

#Region " SalesOrderTransferLine_ListGrid "
  Private Sub SalesOrderTransferLine_ListGrid()
    ' The grid is bound to the same data the report was created with, so both read the rows of one
    ' successful load.
    Dim reportSection As New GridSection(_report.PageType, _salesOrderTransferLine_ListCacheItem.Data, AbstractBorderType.All, False, 8, False, Nothing, False, False, "Total")

    reportSection.AddColumn(DAL.Silos.SalesOrderTransferLine_List.Fields.ASSETSERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Serial No", "", Nothing, 90)
    ' vbNewLine inside a caption puts a line break in the header text, splitting it over two
    ' lines; several headers below do the same.
    reportSection.AddColumn(DAL.Silos.SalesOrderTransferLine_List.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Stock Cage" & vbNewLine & "Ref & Layer", "", Nothing, 150)
    reportSection.AddColumn(DAL.Silos.SalesOrderTransferLine_List.Fields.TRANSFERTOSERVICECONTRACTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Transfer To Service Contract", "", Nothing, 250)
    reportSection.AddColumn(DAL.Silos.SalesOrderTransferLine_List.Fields.SUGGESTEDOWNERCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Suggested Owner" & vbNewLine & "(Repat Contract Only)", "", Nothing, 250)
    reportSection.AddColumn(DAL.Silos.SalesOrderTransferLine_List.Fields.ASSETSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Current" & vbNewLine & "Asset Status", "", Nothing, 150)
    reportSection.AddColumn(DAL.Silos.SalesOrderTransferLine_List.Fields.CURRENTSERVICECONTRACTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Current" & vbNewLine & "Service Contract", "", Nothing, 150)
    ' Masked with "{0:f0}", the order number prints as a fixed-point value with no decimals, so a
    ' value of 1234.7 would show as 1235.
    reportSection.AddColumn(DAL.Silos.SalesOrderTransferLine_List.Fields.SALESORDERNO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Current Consignment" & vbNewLine & "Order No", "", Nothing, 60, , , "{0:f0}")
    reportSection.AddColumn(DAL.Silos.SalesOrderTransferLine_List.Fields.OWNERCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Owner", "", Nothing, 150)
    reportSection.AddColumn(DAL.Silos.SalesOrderTransferLine_List.Fields.ASSETTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset Type", "", Nothing, 90)
    reportSection.AddColumn(DAL.Silos.SalesOrderTransferLine_List.Fields.ASSETMODELNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Model", "", Nothing, 150)
    ' Eleven columns with widths totalling 1640, drawn on an A4 landscape page.
    reportSection.AddColumn(DAL.Silos.SalesOrderTransferLine_List.Fields.MANUFACTURERNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Manufacturer", "", Nothing, 150)

    _report.AddSection(reportSection)
  End Sub

#End Region

End Class
End Namespace
