' Builds a landscape A4 grid of the rows flagged as invalid in a client SIM IMEI import, giving
' the spreadsheet row number, the SIM IMEI number and the error message for each. The constructor
' loads those rows for one client and throws if the load fails. GenerateReport wraps the data in a
' new report and adds the grid, which depends on the report having been created first.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Reports.Common
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants

Namespace Global.GALROREN.Common.Reports.ClientSIMIMEI_InvalidImport.Excel
  Public Class Report : Implements IReport

    Private _report As RalnoRoReport
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _clientSIMIMEI_InvalidImportCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String = "Invalid Rows Report" Implements IReport.DocumentFileName

    Sub New(ClientID As Integer?)
      _clientID = ClientID

      ' The client ID is the only filter, and a Nothing value is passed to Get unchanged.
      _clientSIMIMEI_InvalidImportCacheItem = DataLayer.ClientSIMIMEI_InvalidImport.Get(_clientID)
      ' Throwing here means GenerateReport never runs against data that failed to load.
      If Not _clientSIMIMEI_InvalidImportCacheItem.Success Then
        Throw New CacheItemException(_clientSIMIMEI_InvalidImportCacheItem)
      End If
    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
      _report = New RalnoRoReport(PageTypes.A4_Landscape, _clientSIMIMEI_InvalidImportCacheItem.Data)

      ClientSIMIMEI_InvalidImportGrid()

      Return _report
    End Function

    Private Sub ClientSIMIMEI_InvalidImportGrid()
      Dim gridSection As GridSection = New GridSection(_report.PageType, _clientSIMIMEI_InvalidImportCacheItem.Data, AbstractBorderType.HorizontalLines)
      ' f0 prints the row number with no decimals, so 17 prints as 17 rather than 17.00.
      gridSection.AddColumn(DAL.Silos.ClientSIMIMEI_InvalidImport.Fields.ROWNO, ColumnType.MaskedColumn , alignment:=AlignmentH.MiddleRight , caption:="Excel" & vbNewLine & "Row No", width:=60 , format:="{0:f0}")
      gridSection.AddColumn(DAL.Silos.ClientSIMIMEI_InvalidImport.Fields.SIMIMEINO, ColumnType.TextColumn , alignment:=AlignmentH.MiddleLeft , caption:="SIM IMEI No", width:=200)
      gridSection.AddColumn(DAL.Silos.ClientSIMIMEI_InvalidImport.Fields.ERRORMESSAGE, ColumnType.TextColumn , alignment:=AlignmentH.MiddleLeft , caption:="Error Message", width:=450)
      _report.AddSection(gridSection)
    End Sub

  End Class
End Namespace
