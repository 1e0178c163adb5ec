' Builds a one-grid landscape report of failure categories, filtered by service item type and a
' search text. The constructor runs the list query once and throws CacheItemException if it does
' not succeed, so GenerateReport only ever works on successful data. GenerateReport creates a new
' RalnoRoReport over that data and then calls the grid builder. The grid builder reads the
' report's page type and adds text columns plus checkbox columns for the category's flags.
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

Namespace Global.GALROREN.Common.Reports.FailureCategory.Excel
Public Class Report
    Implements IReport

    Private _report As RalnoRoReport

    Private ReadOnly _serviceItemTypeID As Integer?
    Private ReadOnly _dBSearchText As String
    Private ReadOnly _failureCategory_ListCacheItem As CacheItem

    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    Public Sub New(ServiceItemTypeID As Integer?, DBSearchText As String)
        DocumentFileName = "Failure Categories Report"

        _serviceItemTypeID = ServiceItemTypeID
        _dBSearchText = DBSearchText

        ' Nothing and False are passed ahead of the caller's type filter and search text, and the
        ' filters are passed through unchanged. An empty search text is handed on as it is.
        _failureCategory_ListCacheItem = APSV.DataLayer.FailureCategory_List.Get(Nothing, False, _serviceItemTypeID, _dBSearchText)
        If Not _failureCategory_ListCacheItem.Success Then
            Throw New CacheItemException(_failureCategory_ListCacheItem)
        End If

    End Sub

    Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
        ' _report must be assigned before FailureCategory_ListGrid runs, since that method reads
        ' _report.PageType.
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _failureCategory_ListCacheItem.Data)

        FailureCategory_ListGrid()

        Return _report
    End Function

    Private Sub FailureCategory_ListGrid()

        Dim gsFailureCategory_List = New GridSection(_report.PageType, _failureCategory_ListCacheItem.Data, AbstractBorderType.All)

        ' The service item type name is shown under the heading Step Type.
        gsFailureCategory_List.AddColumn(DAL.Silos.FailureCategory_List.Fields.SERVICEITEMTYPENAME, ColumnType.TextColumn, , MiddleLeft, "Step Type", , , 150)
        gsFailureCategory_List.AddColumn(DAL.Silos.FailureCategory_List.Fields.FAILURECATEGORYNAME, ColumnType.TextColumn, , MiddleLeft, "Failure Category Name", , , 200)
        gsFailureCategory_List.AddColumn(DAL.Silos.FailureCategory_List.Fields.FAILURECODE, ColumnType.TextColumn, , MiddleLeft, "Failure Code", , , 150)
        ' This is the only column added without a width argument, so it takes whatever default
        ' AddColumn applies.
        gsFailureCategory_List.AddColumn(DAL.Silos.FailureCategory_List.Fields.FAILURECATEGORYDESC, ColumnType.TextColumn, , MiddleLeft, "Failure Category Desc")
        ' The Is flags are rendered as checkbox columns centred in their cells, with two-line
        ' headers.
        gsFailureCategory_List.AddColumn(DAL.Silos.FailureCategory_List.Fields.ISINVOICEASMAJORREPAIR, ColumnType.CheckboxColumn, , MiddleCenter, "Invoice As" + vbCrLf + "Major Repair?", , , 90)
        gsFailureCategory_List.AddColumn(DAL.Silos.FailureCategory_List.Fields.ISINVOICEASPAINTREPAIRBOSS, ColumnType.CheckboxColumn, , MiddleCenter, "Invoice As" + vbCrLf + "Paint Repair (Boss)?", , , 90)
        gsFailureCategory_List.AddColumn(DAL.Silos.FailureCategory_List.Fields.ISINVOICEASPAINTREPAIRCANNISTER, ColumnType.CheckboxColumn, , MiddleCenter, "Invoice As" + vbCrLf + "Paint Repair (Cannister)?", , , 90)
        gsFailureCategory_List.AddColumn(DAL.Silos.FailureCategory_List.Fields.ISACTIVE, ColumnType.CheckboxColumn, , MiddleCenter, "Active?", , , 60)

        _report.AddSection(gsFailureCategory_List)

    End Sub

End Class
End Namespace
