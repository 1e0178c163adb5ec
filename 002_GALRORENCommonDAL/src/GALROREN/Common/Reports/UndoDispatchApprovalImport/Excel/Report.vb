' Builds an A4 landscape report from the invalid-import query for one dispatch order ID, showing
' each returned row's spreadsheet row number, serial number and error message. The constructor
' takes the output file name and the order ID, runs the query once and throws if it fails.
' GenerateReport then wraps the cached Data in a new report and calls the grid builder, which adds
' three columns and attaches the grid as the only section.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enumerations
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants

Namespace Global.GALROREN.Common.Reports.UndoDispatchApprovalImport.Excel


   Public Class Report
      Implements IReport

      ''' <summary>
      ''' Nothing until GenerateReport runs. The grid builder reads its PageType and adds to it, so
      ''' it must be assigned first.
      ''' </summary>
      Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

      Private ReadOnly _dispatchOrderID As System.Nullable(Of Integer)

      Private ReadOnly _undoDispatchApproval_InvalidImportCacheItem As CacheItem

      ''' <summary>
      ''' It has no initializer; the constructor writes it through the compiler-generated backing
      ''' field _DocumentFileName. VB names that field by prefixing an underscore to the property
      ''' name, so renaming the property breaks that assignment.
      ''' </summary>
      Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

      Public Sub New(ByVal documentFileName As String, ByVal DispatchOrderID As System.Nullable(Of Integer))
         _DocumentFileName = documentFileName
         _dispatchOrderID = DispatchOrderID

         ' Get the report data
         _undoDispatchApproval_InvalidImportCacheItem = Helpers.APSV.DataLayer.UndoDispatchApproval_InvalidImport.Get(_dispatchOrderID)
         ' A failed fetch throws with the cache item attached, so no instance exists without Data
         ' and GenerateReport need not recheck Success.
         If Not _undoDispatchApproval_InvalidImportCacheItem.Success Then Throw New Structures.CacheItemException(_undoDispatchApproval_InvalidImportCacheItem, False, False)
      End Sub

      Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements IReport.GenerateReport

         ' Each call replaces _report with a new report over the same cached Data. This must
         ' happen before the grid builder, which reads _report.PageType.
         _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _undoDispatchApproval_InvalidImportCacheItem.Data)

         ' Add the Sections to the report
         UndoDispatchApproval_InvalidImportGrid()

         ' Return the report
         Return _report

      End Function


      Private Sub UndoDispatchApproval_InvalidImportGrid()
         ' ROWNO is a centred MaskedColumn formatted with "{0:f0}", which drops decimals: a row
         ' number of 12.0 prints as 12.
         Dim _undoDispatchApproval_InvalidImportGrid As New GridSection(_report.PageType, _undoDispatchApproval_InvalidImportCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.None, False, 8, False, Nothing, False, False,
                                                            "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)

         ' ROWNO
         _undoDispatchApproval_InvalidImportGrid.AddColumn(GALROREN.Common.DAL.Silos.UndoDispatchApproval_InvalidImport.Fields.ROWNO,
                                                  RalnoRo.Reporting.Constants.ColumnType.MaskedColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleCenter,
                                                  "Excel" & vbCrLf & "Row No", "",
                                                  Nothing, 60, Nothing, Nothing, "{0:f0}")

         ' ASSETSERIALNO
         _undoDispatchApproval_InvalidImportGrid.AddColumn(GALROREN.Common.DAL.Silos.UndoDispatchApproval_InvalidImport.Fields.ASSETSERIALNO,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Serial No", "",
                                                  Nothing, 200, Nothing, Nothing, Nothing)

         ' ERRORMESSAGE
         _undoDispatchApproval_InvalidImportGrid.AddColumn(GALROREN.Common.DAL.Silos.UndoDispatchApproval_InvalidImport.Fields.ERRORMESSAGE,
                                                  RalnoRo.Reporting.Constants.ColumnType.TextColumn,
                                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                                  AlignmentH.MiddleLeft,
                                                  "Error Message", "",
                                                  Nothing, 850, Nothing, Nothing, Nothing)

         ' The grid is attached only after all three columns are defined, with the short spacer
         ' type.
         _report.AddSection(_undoDispatchApproval_InvalidImportGrid, RalnoRo.Reporting.Constants.SpacerType.Short)

      End Sub

   End Class

End Namespace
