' Builds a single-grid spreadsheet report of recovered SIM IMEI records, filtered by consignment
' client, a recovery date range and a search text. The constructor fetches the rows through the
' data layer and throws a CacheItemException when the fetch reports failure, so a constructed
' instance always holds a successful cache item. GenerateReport then creates the report over that
' item's data and calls the grid builder. The grid builder needs the report to exist first,
' because it reads the report's page type and adds its section to it.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common

Namespace Global.GALROREN.Common.Reports.SIMIMEI_Recovery.Excel
Public Class Report
  Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Private Fields "
  ''' <summary>
  ''' Set only by GenerateReport, so it is Nothing until then; each call replaces it with a new
  ''' report built from the same loaded data.
  ''' </summary>
  Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
  Private ReadOnly _consignmentClientID As Integer?
  Private ReadOnly _recoveryFromDate As Date?
  Private ReadOnly _recoveryToDate As Date?
  Private ReadOnly _dBSearchText As String
  Private ReadOnly _sIMIMEI_RecoveryListCacheItem As GALROREN.Common.DAL.Framework.CacheItem

#End Region

#Region " RalnoRo.Reporting.Interfaces.IReport Implementation "
  Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#End Region

#Region " Constructors "
  Public Sub New(ByVal ConsignmentClientID As Integer?, ByVal RecoveryFromDate As Date?, ByVal RecoveryToDate As Date?, ByVal DBSearchText As String)
    ' The file name is fixed here rather than supplied by the caller, unlike the filters.
    Me.DocumentFileName = "Recovered SIM IMEI Numbers Report"
    _consignmentClientID = ConsignmentClientID
    _recoveryFromDate = RecoveryFromDate
    _recoveryToDate = RecoveryToDate
    _dBSearchText = DBSearchText
    ' The filters go to the data layer in the order search text, from date, to date, client, which
    ' differs from the constructor's parameter order, so keep this order when editing the call.
    _sIMIMEI_RecoveryListCacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.Get(_dBSearchText, _recoveryFromDate, _recoveryToDate, _consignmentClientID)
    If (_sIMIMEI_RecoveryListCacheItem.Success = False) Then
      Throw New Structures.CacheItemException(_sIMIMEI_RecoveryListCacheItem, False, False)
    End If
  End Sub

#End Region

#Region " RalnoRo.Reporting.Interfaces.IReport Implementation "
  Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
    _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _sIMIMEI_RecoveryListCacheItem.Data)

    SIMIMEI_RecoveryListGrid()

    Return _report
  End Function

#End Region


#Region " SIMIMEI_RecoveryListGrid "
  Private Sub SIMIMEI_RecoveryListGrid()
    Dim reportSection As New GridSection(_report.PageType, _sIMIMEI_RecoveryListCacheItem.Data, AbstractBorderType.All, False, 8, False, Nothing, False, False, "Total")

    reportSection.AddColumn(DAL.Silos.SIMIMEI_RecoveryList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Consignment Client", "", Nothing, 250)
    reportSection.AddColumn(DAL.Silos.SIMIMEI_RecoveryList.Fields.ASSETSERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Serial No", "", Nothing, 260)
    ' The format string renders the recovery date as a two-digit day, an abbreviated month name
    ' and a four-digit year; the four column widths total 930.
    reportSection.AddColumn(DAL.Silos.SIMIMEI_RecoveryList.Fields.RECOVERYDATE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Recovery Date", "", Nothing, 120, , , "{0:dd MMM yyyy}")
    reportSection.AddColumn(DAL.Silos.SIMIMEI_RecoveryList.Fields.SIMIMEINO, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "SIM IMEI No", "", Nothing, 300)

    _report.AddSection(reportSection)
  End Sub

#End Region

End Class
End Namespace
