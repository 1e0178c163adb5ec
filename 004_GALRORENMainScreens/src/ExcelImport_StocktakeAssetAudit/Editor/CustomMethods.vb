Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.Helpers.FileImportHelper.Base
Imports GALROREN.Common.Helpers.FileImportHelper.Model
Imports GALROREN.Common.Structures
Imports System.IO
Imports RalnoRo.WinForms.Helpers

Namespace ExcelImport_StocktakeAssetAudit.Editor

  ''' <summary>
  ''' Loads a Stocktake Asset Audit workbook into the StocktakeAssetAuditImport table for the current
  ''' stocktake, validates it there and reports the valid and invalid row counts. Written after the
  ''' other Excel import editors; StocktakeAssetAudit.Details reviews and commits the rows.
  ''' </summary>
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration
    Private Const ASSETSERIALNO As String = "AssetSerialNo"
    Private Const STOCKTAKEID As String = "StocktakeID"

    Friend Sub New(config As Configuration)
      Me._cfg = config
    End Sub

    Friend Function Import() As ICustomMethodResult
      With Me._cfg.Fields

        ' Clear the message...
        UpdateProgress(String.Empty)

        ' Ask the user to select the Stocktake Asset Audit file to import...
        Dim file As String = MainFormHelpers.ShowOpenFileDialog("Please select a Stocktake Asset Audit file to import", Nothing, "Excel Workbook (*.xlsx)|*.xlsx", Nothing)

        ' Exit if no file selected...
        If String.IsNullOrEmpty(file) Then
          ' No import rows have been deleted yet, so rows from an earlier import stay in place.
          Return New CustomMethodCancel
        End If

        ' Create import file model...
        Dim fim1 As New ImportFileModel(file, Nothing, False, 1, 2)

        ' Only AssetSerialNo is given a sheet heading; the other three columns have none.
        fim1.AddColumn("RowNo", Nothing, GetType(Integer), Nothing, False)
        fim1.AddColumn(ASSETSERIALNO, "Serial No *", GetType(String), 20, False)
        fim1.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
        fim1.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)

        ' Rows from an earlier import for this stocktake are cleared before this file is loaded, so
        ' the two sets are not mixed.
        Dim result As ProcResult = APSV.DataLayer.StocktakeAssetAuditImport_Delete.Execute(Me._cfg.Fields.StocktakeID)

        If Not result.Success Then
          Return New CustomMethodError(result)
        End If

        Dim _importHelper As New Common.Helpers.FileImportHelper.ExcelImportHelper(fim1)
        ' SaveRow stores nothing; it only reports progress for each row read.
        Dim fir1 As FileImportResult = _importHelper.Import(AddressOf Me.SaveRow)

        If Not fir1.IsSuccess Then
          Return New CustomMethodError(fir1.ErrorMessage)
        End If

        ' Add additional column for bulk insert into import data table...
        _importHelper.ImportData.Columns.Add(STOCKTAKEID, GetType(Integer))

        ' Insert other column values...
        For Each row As DataRow In _importHelper.ImportData.Rows
          ' Delete, Validate and the ValidImport and InvalidImport reads are all keyed on this
          ' same StocktakeID.
          row.SetField(STOCKTAKEID, Me._cfg.Fields.StocktakeID)
        Next

        UpdateProgress("Processing row(s)...")

        ' Bulk copy stocktake asset audit import records into the StocktakeAssetAuditImport table...
        fir1 = _importHelper.SQLBulkCopy("StocktakeAssetAuditImport", Nothing)

        ' Check for error...
        If Not fir1.IsSuccess Then
          Dim sMsg As String
          ' Two known error texts are matched by substring and given shorter messages; any other
          ' error is shown as it stands.
          If fir1.ErrorMessage.Contains("permission was denied on the object") Then
            sMsg = "This user does not have permission to execute the bulk insert process"
          ElseIf fir1.ErrorMessage.Contains("Execution Timeout Expired") Then
            sMsg = "The bulk insert process has timed out. Please try again."
          Else
            sMsg = fir1.ErrorMessage
          End If
          UpdateProgress("Row processing failed")
          Return New CustomMethodError(String.Format("{0} processing row(s):{1}{2}{3}", "An error occurred while", vbNewLine, vbNewLine, sMsg))
        End If

        UpdateProgress("Validating import...")

        ' Validate the #temp table for the data being imported...
        ' db(#temp)...
        Dim pr1 As ProcResult = APSV.DataLayer.StocktakeAssetAuditImport_Validate.Execute(Me._cfg.Fields.StocktakeID)

        If Not pr1.Success Then
          UpdateProgress("Import validation failed")

          ' Delete the imported rows...
          result = APSV.DataLayer.StocktakeAssetAuditImport_Delete.Execute(Me._cfg.Fields.StocktakeID)

          If Not result.Success Then
            Return New CustomMethodError(result)
          End If

          Return New CustomMethodError(String.Format("{0} validating the import:{1}{2}{3}", "An error occurred while", vbNewLine, vbNewLine, pr1.ErrorMessage))
        End If

        ' The row cache will be populated with valid row(s)...
        Dim rc1 As CacheItem = APSV.DataLayer.StocktakeAssetAudit_ValidImport.Get(.StocktakeID)

        If Not rc1.Success Then
          Return New CustomMethodError(rc1)
        End If

        ' The row cache will be populated with invalid row(s)...
        Dim rc2 As CacheItem = APSV.DataLayer.StocktakeAssetAudit_InvalidImport.Get(.StocktakeID)

        If Not rc2.Success Then
          Return New CustomMethodError(rc2)
        End If

        Dim iValidRows As Integer = rc1.Data.Rows.Count
        Dim iInvalidRows As Integer = rc2.Data.Rows.Count

        ' With 0 valid and 0 invalid rows the import fails with "This file is empty". With any
        ' invalid rows, for example 8 valid and 2 invalid, the counts are shown and the method
        ' still returns success. Only valid rows with no invalid rows pass silently.
        If iValidRows = 0 OrElse iInvalidRows > 0 Then
          If iInvalidRows = 0 Then
            Return New CustomMethodError("This file is empty")
          Else
            Dim sMessage As String = String.Format("Error(s) occurred while importing this file:{0}{1} valid row(s){2}", vbNewLine & vbNewLine, iValidRows, vbNewLine)
            sMessage &= String.Format("{0} invalid row(s){1}All invalid row(s) must be discarded before the Stocktake Asset Audit can be committed.", iInvalidRows, vbNewLine & vbNewLine)

            MessageBoxHelper.ShowOK(sMessage, True)
          End If
        End If

      End With

      Return New CustomMethodSuccess
    End Function

    Private Function SaveRow(recordNo As Integer, importRow As DataRow) As SaveRowResult
      UpdateProgress(String.Format("Row(s) imported: {0}", recordNo))
      ' Returning a successful result will update the Import File Grid...
      Return New SaveRowResult(Nothing, True)
    End Function

    Private Sub UpdateProgress(message As String)
      Me._cfg.Fields.ImportProgressTextBox.Value = message
      ' DoEvents lets the text box repaint while the import runs on the UI thread.
      ' Main_PreSave_Action has already set Save and Cancel to Disabled before Import runs.
      System.Windows.Forms.Application.DoEvents()
    End Sub

  End Class

End Namespace
