' Builds a single-grid spreadsheet-style report listing the invoice line types. The constructor
' loads the list through the data layer cache and throws if that load fails. GenerateReport then
' creates the report over the loaded rows and only afterwards adds the grid, because the grid
' reads its page type from the report.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Resources
Imports GALROREN.Common.DAL.Framework


Namespace Global.GALROREN.Common.Reports.InvoiceLineType.Excel

  Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Report - Declarations / Constructor "

    Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

    ''' <summary>
    ''' Loaded once per instance. The report and its grid are both bound to this same Data, so
    ''' calling GenerateReport again reuses it without reloading.
    ''' </summary>
    Private ReadOnly _invoiceLineType_ListCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String = "Invoice Line Types Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

    Public Sub New()

      _invoiceLineType_ListCacheItem = Helpers.APSV.DataLayer.InvoiceLineType_List.Get()

      ' Failing here means a failed load surfaces at construction, so GenerateReport never works
      ' on an unsuccessful cache item.
      If Not _invoiceLineType_ListCacheItem.Success Then
        Throw New Structures.CacheItemException(_invoiceLineType_ListCacheItem)
      End If

    End Sub

    Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

      _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _invoiceLineType_ListCacheItem.Data)

      ' Must follow the assignment above, since the grid method dereferences _report for its page
      ' type and for AddSection.
      InvoiceLineType_ListGrid()

      Return _report

    End Function

    Private Sub InvoiceLineType_ListGrid()

      Dim grid As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _invoiceLineType_ListCacheItem.Data)
      grid.AddColumn(InvoiceLineType_List.Fields.INVOICETYPENAME, , , , "Invoice Type", , , 90)
      grid.AddColumn(InvoiceLineType_List.Fields.INVOICELINETYPENAME, , , , "Invoice Line Type", , , 150)
      grid.AddColumn(InvoiceLineType_List.Fields.INVOICELINEFORMATNAME, , , , "Line Format", , , 90)
      grid.AddColumn(InvoiceLineType_List.Fields.INVOICEPRICEBASISNAME, , , , "Price Basis", , , 90)
      grid.AddColumn(InvoiceLineType_List.Fields.PRICEDESC, , , , "Price Basis Desc", , , 150)
      ' These three boolean fields render as centred checkbox columns, and vbCrLf splits each long
      ' header over two lines.
      grid.AddColumn(InvoiceLineType_List.Fields.ISINVOICETOMANUFACTURERCLIENT, RalnoRo.Reporting.Constants.ColumnType.CheckboxColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, "Invoice To" & vbCrLf & "Manufacturer Client?", , , 60)
      grid.AddColumn(InvoiceLineType_List.Fields.ISPRICEBYASSETTYPE, RalnoRo.Reporting.Constants.ColumnType.CheckboxColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, "Price By" & vbCrLf & "Asset Type?", , , 60)
      grid.AddColumn(InvoiceLineType_List.Fields.ISALLOWNEGATIVEPRICE, RalnoRo.Reporting.Constants.ColumnType.CheckboxColumn, , RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, "Allow" & vbCrLf & "Negative Price?", , , 60)
      grid.AddColumn(InvoiceLineType_List.Fields.INTERNALDESC, , , , "Internal Description", , , 250)
      grid.AddColumn(InvoiceLineType_List.Fields.NOMINALCODE, , , , "Nominal Code", , , 90)

      ' The grid is the only section added, so the returned report holds just this table.
      _report.AddSection(grid, RalnoRo.Reporting.Constants.SpacerType.Full)

    End Sub

#End Region

  End Class

End Namespace
