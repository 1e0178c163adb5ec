' Produces a one-grid landscape report of rows from a foreign asset action import that failed,
' listing the row number, serial number, action text and error message. Unlike similar reports,
' the caller supplies the output file name. The constructor loads the rows for the given
' consignment client and throws CacheItemException unless the load succeeds. GenerateReport builds
' a new report on that data and then adds the grid, which needs _report already set.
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

Namespace Global.GALROREN.Common.Reports.ForeignAssetAction_InvalidImport.Excel
Public Class Report
    Implements IReport

    Private _report As RalnoRoReport

    Private ReadOnly _consignmentClientID As Integer?
    Private ReadOnly _foreignAssetAction_InvalidImportCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    Public Sub New(documentFileName As String, ConsignmentClientID As Integer?)
        ' Me. is required because Visual Basic names are case-insensitive, so the parameter
        ' documentFileName hides the property of the same name. Without Me., the parameter would
        ' be assigned to itself.
        Me.DocumentFileName = documentFileName

        _consignmentClientID = ConsignmentClientID

        _foreignAssetAction_InvalidImportCacheItem = APSV.DataLayer.ForeignAssetAction_InvalidImport.[Get](_consignmentClientID)
        If Not _foreignAssetAction_InvalidImportCacheItem.Success Then
            Throw New CacheItemException(_foreignAssetAction_InvalidImportCacheItem)
        End If
    End Sub

    Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _foreignAssetAction_InvalidImportCacheItem.Data)

        ForeignAssetAction_InvalidImportGrid()

        Return _report
    End Function

    Private Sub ForeignAssetAction_InvalidImportGrid()

        Dim gsForeignAssetAction_InvalidImport = New GridSection(_report.PageType, _foreignAssetAction_InvalidImportCacheItem.Data, AbstractBorderType.All)

        ' {0:f0} drops decimals from the row number, so 12.0 prints as 12.
        gsForeignAssetAction_InvalidImport.AddColumn(DAL.Silos.ForeignAssetAction_InvalidImport.Fields.ROWNO, ColumnType.MaskedColumn, , MiddleRight, "Excel" + vbCrLf + "Row No", , , 60, , , "{0:f0}")
        gsForeignAssetAction_InvalidImport.AddColumn(DAL.Silos.ForeignAssetAction_InvalidImport.Fields.ASSETSERIALNO, ColumnType.TextColumn, , MiddleLeft, "Serial No", , , 200)
        gsForeignAssetAction_InvalidImport.AddColumn(DAL.Silos.ForeignAssetAction_InvalidImport.Fields.ACTIONTEXT, ColumnType.TextColumn, , MiddleLeft, "Action Text", , , 400)
        gsForeignAssetAction_InvalidImport.AddColumn(DAL.Silos.ForeignAssetAction_InvalidImport.Fields.ERRORMESSAGE, ColumnType.TextColumn, , MiddleLeft, "Error Message", , , 450)

        _report.AddSection(gsForeignAssetAction_InvalidImport)

    End Sub

End Class
End Namespace
