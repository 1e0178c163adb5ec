' Builds a single-grid spreadsheet report for one service contract, listing import rows with their
' row number, serial number, asset type and error message as the data layer returns them. The
' constructor loads the rows and throws a CacheItemException if the load reports failure, so a
' constructed instance always holds successful data. GenerateReport creates an A4 portrait report
' over that data and then calls the grid builder. The builder depends on that report for its page
' type and to receive the grid section.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common

Namespace Global.GALROREN.Common.Reports.ServiceContractItem_InvaldImport.Excel
Public Class Report
  Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Private Fields "
  ''' <summary>
  ''' Nothing until GenerateReport assigns it; the grid builder must only run after that.
  ''' </summary>
  Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
  Private ReadOnly _serviceContractID As Integer?
  Private ReadOnly _serviceContractItem_InvalidImportCacheItem As GALROREN.Common.DAL.Framework.CacheItem

#End Region

#Region " RalnoRo.Reporting.Interfaces.IReport Implementation "
  Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#End Region

#Region " Constructors "
  Public Sub New(ByVal documentFileName As String, ByVal ServiceContractID As Integer?)
    Me.DocumentFileName = documentFileName
    _serviceContractID = ServiceContractID
    ' Only the contract ID selects the rows; no further options are passed to the data layer.
    _serviceContractItem_InvalidImportCacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractItem_InvalidImport.Get(_serviceContractID)
    If (_serviceContractItem_InvalidImportCacheItem.Success = False) Then
      Throw New Structures.CacheItemException(_serviceContractItem_InvalidImportCacheItem, False, False)
    End If
  End Sub

#End Region

#Region " RalnoRo.Reporting.Interfaces.IReport Implementation "
  Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
    _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait, _serviceContractItem_InvalidImportCacheItem.Data)

    ServiceContractItem_InvalidImportGrid()

    Return _report
  End Function

#End Region


#Region " ServiceContractItem_InvalidImportGrid "
  Private Sub ServiceContractItem_InvalidImportGrid()
    Dim reportSection As New GridSection(_report.PageType, _serviceContractItem_InvalidImportCacheItem.Data, AbstractBorderType.All, False, 8, False, Nothing, False, False, "Total")

    ' "{0:n0}" prints the row number with group separators and no decimals, so 12345 becomes
    ' "12,345" under a culture that groups with commas; this column is right-aligned, unlike the
    ' text columns.
    reportSection.AddColumn(DAL.Silos.ServiceContractItem_InvalidImport.Fields.ROWNO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleRight, "Excel" & vbNewLine & "Row No", "", Nothing, 90, , , "{0:n0}")
    reportSection.AddColumn(DAL.Silos.ServiceContractItem_InvalidImport.Fields.ASSETSERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Serial No", "", Nothing, 120)
    reportSection.AddColumn(DAL.Silos.ServiceContractItem_InvalidImport.Fields.ASSETTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset Type", "", Nothing, 160)
    ' The error message column gets 500 of the 870 total width, the largest share of the four
    ' columns.
    reportSection.AddColumn(DAL.Silos.ServiceContractItem_InvalidImport.Fields.ERRORMESSAGE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Error Message", "", Nothing, 500)

    _report.AddSection(reportSection)
  End Sub

#End Region

End Class
End Namespace
