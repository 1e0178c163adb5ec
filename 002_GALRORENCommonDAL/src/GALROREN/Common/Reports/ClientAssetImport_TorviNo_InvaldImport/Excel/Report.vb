' Builds a spreadsheet report with one grid that lists invalid rows from an asset import. The
' constructor fetches the data once and fails fast if the fetch did not succeed. GenerateReport
' then creates a fresh A4 portrait report over that same data and adds the grid section, so each
' call replaces the previously built report.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports GALROREN.Common.DAL.Silos.ClientAssetImport_TorviNo_InvalidImport
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.ClientAssetImport_TorviNo_InvaldImport.Excel

    Public Class Report
        Implements IReport

        Private _report As RalnoRoReport
        Private ReadOnly _clientAssetImport_TorviNo_InvalidImportCacheItem As Framework.CacheItem
        Public ReadOnly Property DocumentFileName As String = "TorviNo Import Invalid Assets Report" Implements IReport.DocumentFileName

        Public Sub New()

            'Pull data

            _clientAssetImport_TorviNo_InvalidImportCacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ClientAssetImport_TorviNo_InvalidImport.Get
            ' A failed fetch throws here, so no Report instance is ever left holding unsuccessful
            ' data.
            If Not _clientAssetImport_TorviNo_InvalidImportCacheItem.Success Then Throw New CacheItemException(_clientAssetImport_TorviNo_InvalidImportCacheItem)
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

            ' This must run before the grid is built, because the grid reads its page type from
            ' _report.
            _report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait, _clientAssetImport_TorviNo_InvalidImportCacheItem.Data)

            ClientAssetImport_TorviNo_InvalidImportGrid()

            Return _report

        End Function

        Private Sub ClientAssetImport_TorviNo_InvalidImportGrid()

            Const fontsize As Integer = 8

            Dim grid = New GridSection(_report.PageType, _clientAssetImport_TorviNo_InvalidImportCacheItem.Data, , , fontsize)
            ' The "{0:f0}" format shows the row number with no decimals, so a value of 12.0
            ' renders as 12.
            grid.AddColumn(Fields.ROWNO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Excel" & vbCrLf & "Row No", "", Nothing, 90, , , "{0:f0}")
            grid.AddColumn(Fields.SERIALNUMBER, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Serial Number", "", Nothing, 150)
            grid.AddColumn(Fields.ASSETTYPE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset Type", "", Nothing, 150)
            ' Error Message is the only column that is given no width.
            grid.AddColumn(Fields.ERRORMESSAGE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Error Message")

            _report.AddSection(grid, SpacerType.Full)
        End Sub

    End Class

End Namespace
