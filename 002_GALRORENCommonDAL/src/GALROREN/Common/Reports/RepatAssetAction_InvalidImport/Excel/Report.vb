' Builds a one-grid report listing the rows rejected by an asset-action import, selected by a
' single action ID. The constructor fetches the data from the data layer at once and throws if the
' fetch reports failure, so a constructed Report holds successful data. GenerateReport then
' creates an A4 landscape report over that data and stores it in _report. It hands off to the grid
' helper, which reads the page type from _report and appends a three-column section before the
' report is returned.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants

Namespace Global.GALROREN.Common.Reports.RepatAssetAction_InvalidImport.Excel

    Public Class Report

        Implements RalnoRo.Reporting.Interfaces.IReport

        ''' <summary>
        ''' Only GenerateReport sets this, and the grid helper reads it, so that helper must not run
        ''' before a report has been created.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

        'The Report Function Parameters
        Private ReadOnly _repatAssetActionID As Integer?

        'The Report Cache Items
        Private ReadOnly _repatAssetAction_InvalidImportCacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Private _DocumentFileName As String = "Invalid Repat Assets Report"
        Public ReadOnly Property DocumentFileName() As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property

        Public Sub New(RepatAssetActionID As Integer?)

            'Populate the Function Parameters
            _repatAssetActionID = RepatAssetActionID

            'Get the Report Data
            _repatAssetAction_InvalidImportCacheItem = Helpers.APSV.DataLayer.RepatAssetAction_InvalidImport.Get(_repatAssetActionID)
            ' Failing here means GenerateReport never works from an unsuccessful cache item; the
            ' caller gets a CacheItemException built from the failed item instead.
            If _repatAssetAction_InvalidImportCacheItem.Success = False Then Throw New CacheItemException(_repatAssetAction_InvalidImportCacheItem, False, False)

        End Sub

        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

            'Create the Report
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _repatAssetAction_InvalidImportCacheItem.Data)

            ' Each call to GenerateReport replaces _report with a fresh report before this runs,
            ' so repeated calls do not add a second copy of the grid to one report.
            RepatAssetAction_InvalidImportGrid()

            Return _report

        End Function

        ''' <summary>
        ''' The first column shows the Excel row number with the standard "{0:f0}" numeric format,
        ''' zero decimals, so a value such as 12.0 prints as 12.
        ''' </summary>
        Private Sub RepatAssetAction_InvalidImportGrid()

            'Create the Report Section
            Dim DataSection As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _repatAssetAction_InvalidImportCacheItem.Data,
                                                                              RalnoRo.Reporting.Constants.AbstractBorderType.None, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

            'Add the Columns
            DataSection.AddColumn(DAL.Silos.RepatAssetAction_InvalidImport.Fields.ROWNO,
                                  RalnoRo.Reporting.Constants.ColumnType.MaskedColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, "Excel" & vbNewLine & "Row No", "", Nothing, 60, Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            DataSection.AddColumn(DAL.Silos.RepatAssetAction_InvalidImport.Fields.ASSETSERIALNO,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Serial No", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' The error text gets the widest column: 300 of the 450 total made up of 60 + 90 +
            ' 300.
            DataSection.AddColumn(DAL.Silos.RepatAssetAction_InvalidImport.Fields.ERRORMESSAGE,
                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn, RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.MiddleLeft, "Error Message", "", Nothing, 300, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

            ' The grid only becomes part of the report once it is added here, followed by a short
            ' spacer.
            _report.AddSection(DataSection, RalnoRo.Reporting.Constants.SpacerType.Short)

        End Sub

    End Class

End Namespace
