' Imports an Excel workbook of asset serial numbers and action text for the configured consignment
' client into a database staging table, then validates it there and reports how many rows are
' valid and invalid. Import runs the steps in a fixed order: choose the file, define the columns,
' clear the client's earlier staged rows, read the sheet, stamp each row with the client ID, bulk
' copy, validate, then fetch the valid and invalid sets. SaveRow is the per-row callback passed to
' the reader, and its only job is to report progress. UpdateProgress writes to the progress text
' box the screen shares through the configuration.
#Region " Imports "

Imports System.Data
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.FileImportHelper
Imports GALROREN.Common.Helpers.FileImportHelper.Base
Imports GALROREN.Common.Helpers.FileImportHelper.Model
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants.Enums
Imports RalnoRo.WinForms.Constants.Messages
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Helpers

#End Region

Namespace ExcelImport_ForeignAssetAction.Editor
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Constants "

    ''' <summary>
    ''' These names label the model's data columns; the client ID column is added only after the
    ''' file is read.
    ''' </summary>
    Private Const ASSETSERIALNO As String = "AssetSerialNo"
    Private Const ACTIONTEXT As String = "ActionText"
    Private Const CONSIGNMENTCLIENTID As String = "ConsignmentClientID"

#End Region

#Region " Private reference to the config from the parent Screen class "

    Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructor "

    Friend Sub New(config As Configuration)
      ' Setup reference to the configuration object
      _cfg = config
    End Sub

#End Region

#Region " Import "

    ''' <summary>
    ''' Returns a cancel result if no file is chosen and an error result at the first failing step;
    ''' otherwise it returns success, even when invalid rows were found and reported.
    ''' </summary>
    Friend Function Import() As ICustomMethodResult

      Dim screenFields As Fields = _cfg.Fields

      ' *** STEP 1 ***
      ' GET INPUT FILE

      UpdateProgress("")

      Dim inputFilePath As String = MainFormHelpers.ShowOpenFileDialog("Please select a Foreign Assets Action Text file to import",
                                                                       extensionList:="Excel Workbook (*.xlsx)|*.xlsx")

      'INPUT FILE NOT SELECTED
      If String.IsNullOrEmpty(inputFilePath) Then
        ' Nothing has been deleted or read yet, so cancelling leaves the staged data untouched.
        Return New CustomMethodCancel()
      End If

      ' *** STEP 2 ***
      ' ADD COLUMNS TO FILE

      Dim fileModel As New ImportFileModel(inputFilePath,
                                           headerRowNo:=1)

      ' RowNo, IsValid and ErrorMessage pass Nothing as the second argument, while the two data
      ' columns pass spreadsheet header texts such as "Serial No".
      fileModel.AddColumn("RowNo",
                           Nothing,
                           GetType(Int32))

      fileModel.AddColumn(ASSETSERIALNO,
                         "Serial No",
                         GetType(String), 25)

      fileModel.AddColumn(ACTIONTEXT,
                         "Action Text",
                         GetType(String))

      fileModel.AddColumn("IsValid",
                          Nothing,
                          GetType(Boolean))

      fileModel.AddColumn("ErrorMessage",
                          Nothing,
                          GetType(String))

      'DELETE ALL PREVIOUS IMPORT RECORDS
      Dim result = GALROREN.Common.Helpers.APSV.DataLayer.ForeignAssetActionImport_Delete.Execute(screenFields.ConsignmentClientID)

      ' The earlier rows are deleted before the file is read, so a later read or bulk copy failure
      ' leaves this client with no staged rows.
      If result.Success = False Then
        Return New CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\ExcelImport_ForeignAssetAction.Editor\CustomMethods.vb",
                                                                                           "Import")
      End If

      'READ VALID AND INVALID ROWS FROM THE INPUT FILE

      Dim importHelper As New ExcelImportHelper(fileModel)
      ' The reader calls SaveRow once for each row with its record number.
      Dim fileImportResult = importHelper.Import(AddressOf SaveRow)

      'IMPORT FAILED
      If fileImportResult.IsSuccess = False Then
        Return New CustomMethodError(fileImportResult.ErrorMessage)
      End If

      ' *** STEP 3 ***
      ' ADD CLIENTID COLUMN TO FILE

      importHelper.ImportData.Columns.Add(CONSIGNMENTCLIENTID, GetType(Int32))

      ' Every row gets the same client ID, matching the ID that the delete, validate and fetch
      ' calls take.
      For Each row As DataRow In importHelper.ImportData.Rows
        row.SetField(CONSIGNMENTCLIENTID, screenFields.ConsignmentClientID)
      Next

      'SAVE THE DATA TO DB
      UpdateProgress("Processing row(s)...")
      fileImportResult = importHelper.SQLBulkCopy("ForeignAssetActionImport")

      'SAVE FAILED
      If fileImportResult.IsSuccess = False Then
        Dim errorDescription As String
        ' Two known server messages are matched by substring and replaced with plainer text; any
        ' other message is shown unchanged.
        If fileImportResult.ErrorMessage.Contains("permission was denied on the object") Then
          errorDescription = "This user does not have permission to execute the bulk insert process"
        ElseIf fileImportResult.ErrorMessage.Contains("Execution Timeout Expired") Then
          errorDescription = "The bulk insert process has timed out. Please try again."
        Else
          errorDescription = fileImportResult.ErrorMessage
        End If

        UpdateProgress("Row processing failed")
        Return New CustomMethodError($"An error occurred while processing row(s):{vbCrLf}{vbCrLf}{errorDescription}")
      End If

      ' *** STEP 4 ***
      ' VALIDATE THE DATA

      UpdateProgress("Validating import...")
      Dim validateResult = GALROREN.Common.Helpers.APSV.DataLayer.ForeignAssetActionImport_Validate.Execute(screenFields.ConsignmentClientID)

      If validateResult.Success = False Then
        UpdateProgress("Import validation failed")

        ' After a failed validation the staged rows are removed again; if that delete also fails,
        ' its error is returned in place of the validation message.
        result = GALROREN.Common.Helpers.APSV.DataLayer.ForeignAssetActionImport_Delete.Execute(screenFields.ConsignmentClientID)
        If result.Success = False Then
          Return New CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\ExcelImport_ForeignAssetAction.Editor\CustomMethods.vb",
                                                                                             "Import")
        End If
        Return New CustomMethodError($"An error occurred while validating the import:{vbCrLf}{vbCrLf}{validateResult.ErrorMessage}")
      End If

      Dim serialResult = GALROREN.Common.Helpers.APSV.DataLayer.ForeignAssetAction_ValidImport.Get(screenFields.ConsignmentClientID)

      If serialResult.Success = False Then
        Return New CustomMethodError(serialResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\ExcelImport_ForeignAssetAction.Editor\CustomMethods.vb",
                                                                                            "Import")
      End If

      Dim invalidResult = GALROREN.Common.Helpers.APSV.DataLayer.ForeignAssetAction_InvalidImport.Get(screenFields.ConsignmentClientID)

      If invalidResult.Success = False Then
        Return New CustomMethodError(invalidResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\ExcelImport_ForeignAssetAction.Editor\CustomMethods.vb",
                                                                                              "Import")
      End If
      ' The summary uses only the row counts of the two result sets.
      Dim validRowCount As Int32 = serialResult.Data.Rows.Count
      Dim invalidRowCount As Int32 = invalidResult.Data.Rows.Count


      ' *** STEP 5 ***
      ' DISPLAY SUMMARY TO USER

      'VALIDATION FAILED
      If validRowCount = 0 OrElse invalidRowCount > 0 Then
        'EMPTY FILE OR BLANK FIELDS
        If invalidRowCount = 0 Then
          ' Reached only with 0 valid and 0 invalid rows.
          Return New CustomMethodError("This file is empty")
        End If
        ' With 8 valid and 2 invalid rows, the message lists both counts and warns that the
        ' invalid rows must be dealt with.
        Dim message As String = $"Error(s) occurred while importing this file:{vbCrLf & vbCrLf}{validRowCount} valid row(s){vbCrLf}"
        message &= $"{invalidRowCount} invalid row(s){vbCrLf & vbCrLf}All invalid row(s) must be resolved or discarded before Action Text can be added to the Asset(s)."
        MessageBoxHelper.ShowOK(message, True)
      End If

      ' Also reached after the invalid-row warning has been shown.
      Return New CustomMethodSuccess()

    End Function

#End Region

#Region " - SaveRow - "

    ''' <summary>
    ''' Saves nothing itself; it shows the running count and returns a SaveRowResult constructed
    ''' with Nothing and True.
    ''' </summary>
    Private Function SaveRow(recordNo As Integer,
                             importRow As DataRow) As SaveRowResult
      UpdateProgress($"Row(s) imported: {recordNo}")
      Return New SaveRowResult(Nothing, True)
    End Function

#End Region

#Region " FORM HELPERS "

    Private Sub UpdateProgress(message As String)
      _cfg.Fields.ImportProgressTextBox.Value = message
      ' Processes pending window messages so the new text is painted before the next long step
      ' blocks the form.
      Application.DoEvents()
    End Sub

#End Region

  End Class
End Namespace
