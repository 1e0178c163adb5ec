' Performs the SIM IMEI import for one client as a staged pipeline. It chooses an .xlsx file,
' clears that client's earlier staging rows, reads the sheet through ExcelImportHelper and stamps
' each row with ClientID. It then bulk copies the rows into the ClientSIMIMEIImport table, runs a
' validation procedure and reads back the valid and invalid rows. Each step returns a CustomMethod
' result at its first failure, so later steps run only after earlier ones succeed. UpdateProgress
' writes each stage to the dialog's progress box.
Imports RalnoRo.WinForms.Base.CustomMethods
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.FileImportHelper
Imports GALROREN.Common.Helpers.FileImportHelper.Base
Imports GALROREN.Common.Helpers.FileImportHelper.Model
Imports GALROREN.Common.Structures


Namespace ExcelImport_ClientSIMIMEI.Editor

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Private Const SIMIMEINO As String = "SIMIMEINo"
        Private Const CLIENTID As String = "ClientID"

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns CustomMethodCancel when no file is chosen and CustomMethodError at the first
        ''' failing step. Otherwise it returns CustomMethodSuccess, even after invalid rows were
        ''' reported to the user.
        ''' </summary>
        Friend Function Import() As ICustomMethodResult
            With _cfg.Fields
                'PROGRESS
                UpdateProgress("")

                Dim filePath As String = MainFormHelpers.ShowOpenFileDialog(
                    "Please select a Client SIM IMEI Number file to import",
                    Nothing,
                    "Excel Workbook (*.xlsx)|*.xlsx",
                    Nothing)
                If String.IsNullOrEmpty(filePath) Then
                    Return New CustomMethodCancel()
                End If

                ' Four columns are declared, and only SIMIMEINO is given a second name and a size
                ' (20); RowNo, IsValid and ErrorMessage pass Nothing for both.
                Dim importFile As New ImportFileModel(filePath, Nothing, False, 1, 2)
                importFile.AddColumn("RowNo", Nothing, GetType(Int32), Nothing, False)
                importFile.AddColumn(SIMIMEINO, "SIM IMEI No", GetType(String), 20, False)
                importFile.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
                importFile.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)

                Dim deleteResult As ProcResult
                ' Clears staging rows left for this client by an earlier run, so the bulk copy and
                ' validation see only this file's rows.
                deleteResult = APSV.DataLayer.ClientSIMIMEIImport_Delete.Execute(.ClientID)
                If Not deleteResult.Success Then
                    Return New CustomMethodError(deleteResult)
                End If

                Dim excelImportHelper As New ExcelImportHelper(importFile)
                Dim importFileResult As FileImportResult
                ' SaveRow is called for each row read; here it only reports progress.
                importFileResult = excelImportHelper.Import(AddressOf SaveRow)
                If Not importFileResult.IsSuccess Then
                    Return New CustomMethodError(importFileResult.ErrorMessage)
                End If

                'Add Client ID
                excelImportHelper.ImportData.Columns.Add(CLIENTID, GetType(Int32))
                ' ClientID is added after reading because it is not among the declared columns;
                ' every row gets the same client's ID before the bulk copy.
                For Each importrow As DataRow In excelImportHelper.ImportData.Rows
                    importrow.SetField(CLIENTID, .ClientID)
                Next

                'PROGRESS
                UpdateProgress("Processing row(s)...")

                importFileResult = excelImportHelper.SQLBulkCopy("ClientSIMIMEIImport", Nothing)

                If Not importFileResult.IsSuccess Then
                    Dim errorMessage As String
                    ' Two known database error texts are replaced by plainer wording; any other
                    ' message passes through unchanged.
                    If importFileResult.ErrorMessage.Contains("permission was denied on the object") Then
                        errorMessage = "This user does not have permission to execute the bulk insert process"
                    ElseIf importFileResult.ErrorMessage.Contains("Execution Timeout Expired") Then
                        errorMessage = "The bulk insert process has timed out. Please try again."
                    Else
                        errorMessage = importFileResult.ErrorMessage
                    End If

                    'PROGRESS
                    UpdateProgress("Row processing failed")

                    Return New CustomMethodError($"An error occurred while processing row(s):{vbNewLine}{vbNewLine}{errorMessage}")
                End If

                'PROGRESS
                UpdateProgress("Validating import...")

                Dim validateResult As ProcResult
                validateResult = APSV.DataLayer.ClientSIMIMEIImport_Validate.Execute(.ClientID)
                If Not validateResult.Success Then
                    'PROGRESS
                    UpdateProgress("Import validation failed")

                    ' A failed validation removes the staged rows again. If that delete fails, its
                    ' error is returned instead of the validation error.
                    deleteResult = APSV.DataLayer.ClientSIMIMEIImport_Delete.Execute(.ClientID)
                    If Not deleteResult.Success Then
                        Return New CustomMethodError(deleteResult)
                    End If

                    Return New CustomMethodError($"An error occurred while validating the import:{vbNewLine}{vbNewLine}{validateResult.ErrorMessage}")
                End If

                Dim validRowsResult As CacheItem
                validRowsResult = APSV.DataLayer.ClientSIMIMEI_ValidImport.Get(.ClientID)
                If Not validRowsResult.Success Then
                    Return New CustomMethodError(validRowsResult)
                End If

                Dim invalidRowsResult As CacheItem
                invalidRowsResult = APSV.DataLayer.ClientSIMIMEI_InvalidImport.Get(.ClientID)
                If Not invalidRowsResult.Success Then
                    Return New CustomMethodError(invalidRowsResult)
                End If

                Dim validRowCount As Integer = validRowsResult.Data.Rows.Count
                Dim invalidRowCount As Integer = invalidRowsResult.Data.Rows.Count
                ' No valid and no invalid rows means an empty file and an error. A zero valid
                ' count with any rows implies invalid rows exist, so the message appears exactly
                ' when invalid rows exist. For example, 5 valid and 2 invalid shows "5 valid
                ' row(s)" and "2 invalid row(s)", while 5 valid and 0 invalid shows nothing.
                ' Either way, success is returned afterwards.
                If validRowCount = 0 OrElse invalidRowCount > 0 Then
                    If invalidRowCount = 0 Then
                        Return New CustomMethodError("This file is empty")
                    End If
                    Dim message As String = $"Error(s) occurred while importing this file:{vbNewLine & vbNewLine}{validRowCount} valid row(s){vbNewLine}"
                    message &= $"{invalidRowCount} invalid row(s){vbNewLine & vbNewLine}All invalid row(s) must be resolved or discarded before Client SIM IMEI Number(s) can be imported."
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(message, True)
                End If

                Return New CustomMethodSuccess
            End With
        End Function
        ''' <summary>
        ''' Row callback for ExcelImportHelper. recordNo drives the progress text, for example
        ''' "Row(s) imported: 3", and the same SaveRowResult(Nothing, True) is returned whatever the
        ''' row holds.
        ''' </summary>
        Private Function SaveRow(recordNo As Int32, importRow As DataRow) As SaveRowResult

            'PROGRESS
            UpdateProgress($"Row(s) imported: {recordNo}")

            Return New SaveRowResult(Nothing, True)
        End Function

        Private Sub UpdateProgress(message As String)
            'PROGRESS
            _cfg.Fields.ImportProgressTextBox.Value = message
            ' DoEvents lets the progress text repaint while the import runs synchronously from the
            ' button click.
            Application.DoEvents()
        End Sub

    End Class

End Namespace
