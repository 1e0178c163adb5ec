Imports System.Drawing
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces

Namespace Global.GALROREN.Common.Reports.SQLTimeoutAlert.Template
''' <summary>
''' The one-page PDF the SQL timeout alert job attaches to its e-mail: the alert text and, on Azure,
''' the database's service level in the colour the job chose (red when elevated).
''' </summary>
Public Class Report
    Implements IReport

    Private _report As Rendering.RalnoRoReport
    Private ReadOnly _alertText As String
    Private ReadOnly _azureLevelText As String
    Private ReadOnly _azureLevelTextColour As Color

    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    Sub New(alertText As String, azureLevelText As String, azureLevelTextColour As Color)
        _alertText = alertText
        _azureLevelText = azureLevelText
        _azureLevelTextColour = azureLevelTextColour
        DocumentFileName = $"SQL Timeout Alert {Date.Now:yyyy_MM_dd_HHmm}"
    End Sub

    Public Function GenerateReport() As Rendering.RalnoRoReport Implements IReport.GenerateReport
        _report = New Rendering.RalnoRoReport(PageTypes.A4_Portrait, Nothing)
        _report.AddHeaderSection(Common.GenericHeader("SQL Timeout Alert"))
        _report.AddFooterSection(Common.GenericFooter)
        _report.AddTextSection(_alertText, isBold:=True)
        If _azureLevelText IsNot Nothing Then _report.AddTextSection(_azureLevelText, isBold:=True, fontColour:=_azureLevelTextColour)
        Return _report
    End Function

End Class
End Namespace
