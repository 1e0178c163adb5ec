' Builds an A4 landscape report from the invalid-import query for one owner client ID, showing
' each returned row's spreadsheet row number, serial number and error message. The constructor
' takes the output file name and the owner client ID, fetches the rows once and throws if that
' fails. GenerateReport then wraps the cached Data in a new report and calls the grid builder,
' which adds three columns and attaches the grid as the only section.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enumerations
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants

Namespace Global.GALROREN.Common.Reports.UndoRepatAssetActionImport.Excel


   Public Class Report
      Implements IReport

      ''' <summary>
      ''' It stays Nothing until GenerateReport assigns it, and the grid builder reads its PageType,
      ''' so the call order inside GenerateReport matters.
      ''' </summary>
      Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

      Private ReadOnly _ownerClientID As System.Nullable(Of Integer)

      Private ReadOnly _undoRepatAssetAction_InvalidImportCacheItem As CacheItem

      ''' <summary>
      ''' The constructor sets it via the hidden backing field _DocumentFileName that VB generates
      ''' for this auto-property; renaming the property would leave that assignment pointing at
      ''' nothing.
      ''' </summary>
      Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

      Public Sub New(ByVal documentFileName As String, ByVal OwnerClientID As System.Nullable(Of Integer))
         _DocumentFileName = documentFileName
         _ownerClientID = OwnerClientID

         ' Get the report data
         _undoRepatAssetAction_InvalidImportCacheItem = Helpers.APSV.DataLayer.UndoRepatAssetAction_InvalidImport.Get(_ownerClientID)
         ' A CacheItemException carrying the failed cache item ends construction, so any existing
         ' instance has Data ready for GenerateReport.
         If Not _undoRepatAssetAction_InvalidImportCacheItem.Success Then Throw New Structures.CacheItemException(_undoRepatAssetAction_InvalidImportCacheItem, False, False)
      End Sub

      Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements IReport.GenerateReport

         ' A new report replaces _report on every call, over the same cached Data, and it must
         ' exist before the grid builder reads _report.PageType.
         _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _undoRepatAssetAction_InvalidImportCacheItem.Data)

         ' Add the Sections to the report
         UndoRepatAssetAction_InvalidImportGrid()

         ' Return the report
         Return _report

      End Function


      Private Sub UndoRepatAssetAction_InvalidImportGrid()
         ' ROWNO is a centred MaskedColumn using "{0:f0}", so a value of 7.0 prints as 7. The
         ' serial number and error message columns are left-aligned text, and the column order
         ' follows the AddColumn calls below.
         Dim _undoRepatAssetAction_InvalidImportGrid As New GridSection(_report.PageType, _undoRepatAssetAction_InvalidImportCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.None, False, 8, False, Nothing, False, False,
                                                            "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

         ' ROWNO
         _undoRepatAssetAction_InvalidImportGrid.AddColumn(GALROREN.Common.DAL.Silos.UndoRepatAssetAction_InvalidImport.Fields.ROWNO,
                                                  RalnoRo.Reporting.Constants.ColumnType.MaskedColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleCenter,
                                                  "Excel" & vbCrLf & "Row No", "",
                                                  Nothing, 60, Nothing, Nothing, "{0:f0}")

         ' ASSETSERIALNO
         _undoRepatAssetAction_InvalidImportGrid.AddColumn(GALROREN.Common.DAL.Silos.UndoRepatAssetAction_InvalidImport.Fields.ASSETSERIALNO,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Serial No", "",
                                                  Nothing, 200, Nothing, Nothing, Nothing)

         ' ERRORMESSAGE
         _undoRepatAssetAction_InvalidImportGrid.AddColumn(GALROREN.Common.DAL.Silos.UndoRepatAssetAction_InvalidImport.Fields.ERRORMESSAGE,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Error Message", "",
                                                  Nothing, 850, Nothing, Nothing, Nothing)

         ' The grid is added to the report only once all three columns exist, with the short
         ' spacer type.
         _report.AddSection(_undoRepatAssetAction_InvalidImportGrid, RalnoRo.Reporting.Constants.SpacerType.Short)

      End Sub


   End Class

End Namespace
