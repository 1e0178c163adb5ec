' Builds a single-grid spreadsheet report of the items on one service contract. The constructor
' loads the item list through the data layer, passing two fixed False flags along with the
' contract ID, and throws a CacheItemException if the load reports failure. GenerateReport creates
' an A4 portrait report over the loaded data and then calls the grid builder. The builder relies
' on that report for its page type and to receive the grid section.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common

Namespace Global.GALROREN.Common.Reports.ServiceContractItem.Excel
Public Class Report
  Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Private Fields "
  ''' <summary>
  ''' Assigned only in GenerateReport, so the grid builder must run after it and never before.
  ''' </summary>
  Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
  Private ReadOnly _serviceContractID As Integer?
  Private ReadOnly _serviceContractItem_ListCacheItem As GALROREN.Common.DAL.Framework.CacheItem

#End Region

#Region " RalnoRo.Reporting.Interfaces.IReport Implementation "
  Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#End Region

#Region " Constructors "
  Public Sub New(ByVal documentFileName As String, ByVal ServiceContractID As Integer?)
    Me.DocumentFileName = documentFileName
    _serviceContractID = ServiceContractID
    ' Both extra flags are always False here, so every instance loads the list with the same
    ' options and differs only by contract.
    _serviceContractItem_ListCacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractItem_List.Get(_serviceContractID, False, False)
    If (_serviceContractItem_ListCacheItem.Success = False) Then
      Throw New Structures.CacheItemException(_serviceContractItem_ListCacheItem, False, False)
    End If
  End Sub

#End Region

#Region " RalnoRo.Reporting.Interfaces.IReport Implementation "
  Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
    _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait, _serviceContractItem_ListCacheItem.Data)

    ServiceContractItem_ListGrid()

    Return _report
  End Function

#End Region


#Region " ServiceContractItem_ListGrid "
  Private Sub ServiceContractItem_ListGrid()
    Dim reportSection As New GridSection(_report.PageType, _serviceContractItem_ListCacheItem.Data, AbstractBorderType.All, False, 8, False, Nothing, False, False, "Total")

    reportSection.AddColumn(DAL.Silos.ServiceContractItem_List.Fields.ASSETSERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Serial No", "", Nothing, 120)
    reportSection.AddColumn(DAL.Silos.ServiceContractItem_List.Fields.ASSETTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset Type", "", Nothing, 200)
    ' The added and removed details come from text fields, so no format string is applied to them;
    ' the four column widths total 640.
    reportSection.AddColumn(DAL.Silos.ServiceContractItem_List.Fields.ADDEDTEXT, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Added By", "", Nothing, 160)
    reportSection.AddColumn(DAL.Silos.ServiceContractItem_List.Fields.REMOVEDTEXT, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Removed By", "", Nothing, 160)

    _report.AddSection(reportSection)
  End Sub

#End Region

End Class
End Namespace
