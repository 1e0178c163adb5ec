' Builds an A4 landscape grid report of sales order import rows, each carrying an error message,
' for a single nullable sales order ID. The constructor loads the rows through
' DataLayer.SalesOrderLine_InvalidImport and throws a CacheItemException if the load did not
' succeed, so GenerateReport only ever works on successfully loaded data. GenerateReport creates a
' fresh RalnoRoReport over those rows and then adds one ten-column grid section, with the error
' message as the last column.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Reports.SalesOrderLine_InvalidImport.Excel

#Region " Screen Report "

    Public Class Report
        Implements IReport


#Region " Variables "

        ''' <summary>
        ''' This is replaced on each GenerateReport call and read by the grid builder for its page
        ''' type.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _salesOrderID As Nullable(Of Integer)
        Private ReadOnly _salesOrderLine_InvalidImportCacheItem As CacheItem
        Public ReadOnly Property DocumentFileName As String = "Invalid Assets Report" Implements IReport.DocumentFileName

#End Region

#Region " Initialisation "

        Public Sub New(
            ByVal SalesOrderID As Nullable(Of Integer))

            _salesOrderID = SalesOrderID

            ' The load happens once here, so repeated GenerateReport calls reuse the same rows.
            _salesOrderLine_InvalidImportCacheItem = DataLayer.SalesOrderLine_InvalidImport.Get(_salesOrderID)
            ' A failed load stops construction, so no instance ever holds unsuccessful data.
            If Not _salesOrderLine_InvalidImportCacheItem.Success Then Throw New CacheItemException(_salesOrderLine_InvalidImportCacheItem, False, False)

        End Sub

#End Region

#Region "Methods"

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

            ' This has to come before the grid builder, which reads _report.PageType.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _salesOrderLine_InvalidImportCacheItem.Data)

            SalesOrderLine_InvalidImportGrid()

            Return _report

        End Function

        Private Sub SalesOrderLine_InvalidImportGrid()

            ' A single grid spans all loaded rows, and vbCrLf in a header splits its text over two
            ' lines.
            Dim gs As New GridSection(_report.PageType, _salesOrderLine_InvalidImportCacheItem.Data, AbstractBorderType.All, False, 8, False, Nothing, False, False, "Total")
            ' The f0 format prints the row number without decimals, so a value of 12.0 shows as
            ' 12.
            gs.AddColumn(DAL.Silos.SalesOrderLine_InvalidImport.Fields.ROWNO, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Excel" & vbCrLf & "Row No",,,60,,,"{0:f0}")
            gs.AddColumn(DAL.Silos.SalesOrderLine_InvalidImport.Fields.ASSETSERIALNO, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Serial No",,,90)
            gs.AddColumn(DAL.Silos.SalesOrderLine_InvalidImport.Fields.SERVICECONTRACTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Service" & vbCrLf & "Contract",,,150)
            gs.AddColumn(DAL.Silos.SalesOrderLine_InvalidImport.Fields.SUGGESTEDOWNERCLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Suggested Owner",,,150)
            gs.AddColumn(DAL.Silos.SalesOrderLine_InvalidImport.Fields.ASSETTYPENAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Asset Type", , , 90)
            gs.AddColumn(DAL.Silos.SalesOrderLine_InvalidImport.Fields.ASSETMODELNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Model",,,150)
            gs.AddColumn(DAL.Silos.SalesOrderLine_InvalidImport.Fields.MANUFACTURERNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Manufacturer",,,150)
            ' The year uses the same f0 format, so any decimal part is dropped.
            gs.AddColumn(DAL.Silos.SalesOrderLine_InvalidImport.Fields.MANUFACTUREYEAR, ColumnType.MaskedColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Year of" & vbCrLf & "Manufacture",,,60,,,"{0:f0}")
            gs.AddColumn(DAL.Silos.SalesOrderLine_InvalidImport.Fields.CLIENTPALLETREF, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Client" & vbCrLf & "Pallet Ref",,,90)
            ' The error message comes last and gets the largest trailing numeric argument of any
            ' column here, 300, against 60 to 150 for the others.
            gs.AddColumn(DAL.Silos.SalesOrderLine_InvalidImport.Fields.ERRORMESSAGE, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Error Message",,,300)

            _report.AddSection(gs)

        End Sub

#End Region

    End Class

#End Region

End Namespace
