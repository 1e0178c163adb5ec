' Produces a one-grid landscape report of dispatch order import rows that failed, showing the
' spreadsheet row number, serial number and error message. The constructor loads the rows for the
' given dispatch order and throws CacheItemException unless the load succeeds. GenerateReport then
' builds a new report on that data and only afterwards adds the grid, because the grid builder
' depends on _report being set.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Interfaces
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Constants.AlignmentH
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering

Namespace Global.GALROREN.Common.Reports.DispatchOrder_InvalidImport.Excel
Public Class Report
    Implements IReport

    Private _report As RalnoRoReport

    Private ReadOnly _dispatchOrderID As Integer?
    Private ReadOnly _dispatchOrder_InvalidImportCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    Public Sub New(DispatchOrderID As Integer?)
        DocumentFileName = "Invalid Assets Report"

        _dispatchOrderID = DispatchOrderID

        ' Loading happens here rather than in GenerateReport, so a failed lookup stops
        ' construction before any report exists.
        _dispatchOrder_InvalidImportCacheItem = APSV.DataLayer.DispatchOrder_InvalidImport.[Get](_dispatchOrderID)
        If Not _dispatchOrder_InvalidImportCacheItem.Success Then
            Throw New CacheItemException(_dispatchOrder_InvalidImportCacheItem)
        End If

    End Sub

    Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _dispatchOrder_InvalidImportCacheItem.Data)

        DispatchOrder_InvalidImportGrid()

        Return _report
    End Function

    Private Sub DispatchOrder_InvalidImportGrid()

        Dim gsDispatchOrder_InvalidImport = New GridSection(_report.PageType, _dispatchOrder_InvalidImportCacheItem.Data, AbstractBorderType.All)

        ' {0:f0} prints the row number as fixed-point with no decimals, so a value of 7.0 shows as
        ' 7.
        gsDispatchOrder_InvalidImport.AddColumn(DAL.Silos.DispatchOrder_InvalidImport.Fields.ROWNO, ColumnType.MaskedColumn, , MiddleRight, "Excel" + vbCrLf + "Row No", , , 60, , , "{0:f0}")
        gsDispatchOrder_InvalidImport.AddColumn(DAL.Silos.DispatchOrder_InvalidImport.Fields.ASSETSERIALNO, ColumnType.TextColumn, , MiddleLeft, "Serial No", width:=90)
        gsDispatchOrder_InvalidImport.AddColumn(DAL.Silos.DispatchOrder_InvalidImport.Fields.ERRORMESSAGE, ColumnType.TextColumn, , MiddleLeft, "Error Message", width:=250)

        _report.AddSection(gsDispatchOrder_InvalidImport)

    End Sub

End Class
End Namespace
