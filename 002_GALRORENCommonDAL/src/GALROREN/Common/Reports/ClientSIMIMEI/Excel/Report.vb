' Builds a landscape A4 grid listing client SIM IMEI numbers, with the asset serial number and the
' date on which each was used. The constructor fetches rows filtered by client, search text,
' used-date range and the used and unused flags, and it throws if the fetch fails. GenerateReport
' then creates the report from that data and adds the grid, which needs the report to exist first.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Reports.Common
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants

Namespace Global.GALROREN.Common.Reports.ClientSIMIMEI.Excel
  Public Class Report : Implements IReport

    Private _report As RalnoRoReport
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _dBSearchText As String
    Private ReadOnly _usedFromDate As Date?
    Private ReadOnly _usedToDate As Date?
    Private ReadOnly _isUsed As Boolean
    Private ReadOnly _isUnused As Boolean
    Private ReadOnly _clientSIMIMEICacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String = "Client SIM IMEI Numbers Report" Implements IReport.DocumentFileName

    Sub New(ClientID As Integer?, DBSearchText As String, UsedFromDate As Date?, UsedToDate As Date?, IsUsed As Boolean, IsUnused As Boolean)
      _clientID = ClientID
      _dBSearchText = DBSearchText
      _usedFromDate = UsedFromDate
      _usedToDate = UsedToDate
      _isUsed = IsUsed
      _isUnused = isUnused

      ' Get takes the date range first and the search text last, which is a different order from
      ' the constructor's parameters.
      _clientSIMIMEICacheItem = DataLayer.ClientSIMIMEI.Get(_usedFromDate, _usedToDate, _clientID, _isUsed, _isUnused, _dBSearchText)
      ' A failed fetch aborts construction, so GenerateReport always works on loaded data.
      If Not _clientSIMIMEICacheItem.Success Then
        Throw New CacheItemException(_clientSIMIMEICacheItem)
      End If
    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
      _report = New RalnoRoReport(PageTypes.A4_Landscape, _clientSIMIMEICacheItem.Data)

      ClientSIMIMEIGrid()

      Return _report
    End Function

    Private Sub ClientSIMIMEIGrid()
      Dim gridSection As GridSection = New GridSection(_report.PageType, _clientSIMIMEICacheItem.Data, AbstractBorderType.HorizontalLines)
      ' Widths are in the grid's units, and these four columns add up to 1200 (350 × 3 + 150).
      gridSection.AddColumn(DAL.Silos.ClientSIMIMEI.Fields.CLIENTNAME, ColumnType.TextColumn , alignment:=AlignmentH.MiddleLeft , caption:="Client", width:=350)
      gridSection.AddColumn(DAL.Silos.ClientSIMIMEI.Fields.SIMIMEINO, ColumnType.TextColumn , alignment:=AlignmentH.MiddleLeft , caption:="SIM IMEI No", width:=350)
      gridSection.AddColumn(DAL.Silos.ClientSIMIMEI.Fields.ASSETSERIALNO, ColumnType.TextColumn , alignment:=AlignmentH.MiddleLeft , caption:="Used in" & vbNewLine & "Asset Serial No", width:=350)
      ' Shows the used date as a two-digit day, an abbreviated month name and a four-digit year.
      gridSection.AddColumn(DAL.Silos.ClientSIMIMEI.Fields.USEDDATE, ColumnType.TextColumn , alignment:=AlignmentH.MiddleCenter , caption:="Used Date", width:=150 , format:="{0:dd MMM yyyy}")
      _report.AddSection(gridSection)
    End Sub

  End Class
End Namespace
