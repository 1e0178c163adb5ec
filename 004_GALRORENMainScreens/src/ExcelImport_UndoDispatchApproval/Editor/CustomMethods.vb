' Imports an Excel workbook of asset serial numbers against the dispatch order held in Fields,
' staging the rows through a database table and reporting validation results. Import runs the
' delete procedure for the order and reads the file with SaveRow as the per-row callback. It then
' stamps each row with the order ID, bulk-copies the rows into UndoDispatchApprovalImport, runs
' the validate procedure and counts valid and invalid rows. UpdateProgress writes each stage to
' the progress box.
Imports RalnoRo
Imports GALROREN.Common.Structures

Namespace ExcelImport_UndoDispatchApproval.Editor
    Public Class CustomMethods
        Inherits WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration
        Private Const ASSETSERIALNO = "AssetSerialNo"
        Private Const DISPATCHORDERID = "DispatchOrderID"

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function Import() As ICustomMethodResult
            Dim fld = _cfg.Fields

            ' Clears any message left from an earlier run before the file dialog opens.
            UpdateProgress("")
            Dim filePath = MainFormHelpers.ShowOpenFileDialog("Please select a Undo Dispatch Approval Text file to import", Nothing, "Excel Workbook (*.xlsx)|*.xlsx", Nothing)

            ' An empty or missing path ends the import as a cancel rather than an error.
            If String.IsNullOrEmpty(filePath) Then Return New Common.Structures.CustomMethodCancel

            Dim importModel As New GALROREN.Common.Helpers.FileImportHelper.Model.ImportFileModel(filePath, Nothing, False, 1, 2)

            importModel.AddColumn("RowNo", , GetType(Integer))
            importModel.AddColumn(ASSETSERIALNO, "Serial No", GetType(String), 25)
            importModel.AddColumn("IsValid", , GetType(Boolean))
            importModel.AddColumn("ErrorMessage", , GetType(String))


            ' The delete runs before the file is read, so a database failure here stops the import
            ' before anything is staged.
            Dim procResult = Common.Helpers.APSV.DataLayer.UndoDispatchApprovalImport_Delete.Execute(fld.DispatchOrderID)
            If Not procResult.Success Then Return New CustomMethodError(procResult)

            Dim fileImportHelper As New Common.Helpers.FileImportHelper.ExcelImportHelper(importModel)
            Dim fileImportResult = fileImportHelper.Import(AddressOf SaveRow)

            If Not fileImportResult.IsSuccess Then Return New CustomMethodError(fileImportResult.ErrorMessage)

            ' The order ID is not a workbook column, so it is added after reading and set on every
            ' row before the bulk copy.
            fileImportHelper.ImportData.Columns.Add(DISPATCHORDERID, GetType(Integer))

            For Each row As DataRow In fileImportHelper.ImportData.Rows
                row.SetField(Of Integer?)(DISPATCHORDERID, fld.DispatchOrderID)
            Next

            UpdateProgress("Processing row(s)...")
            fileImportResult = fileImportHelper.SQLBulkCopy("UndoDispatchApprovalImport")

            If Not fileImportResult.IsSuccess Then
                Dim message As String

                ' Known server errors are matched by their text and reworded, and any other
                ' message is passed through unchanged.
                If fileImportResult.ErrorMessage.Contains("permission was denied on the object") Then
                    message = "This user does not have permission to execute the bulk insert process"
                ElseIf fileImportResult.ErrorMessage.Contains("Execution Timeout Expired") Then
                    message = "The bulk insert process has timed out. Please try again."
                Else
                    message = fileImportResult.ErrorMessage
                End If

                UpdateProgress("Row processing failed")
                Return New CustomMethodError($"An error occurred while processing row(s):{vbCrLf}{vbCrLf}{message}")
            End If

            UpdateProgress("Validating import...")
            Dim checkResult = Common.Helpers.APSV.DataLayer.UndoDispatchApprovalImport_Validate.Execute(fld.DispatchOrderID)

            If Not checkResult.Success Then
                UpdateProgress("Import validation failed")

                ' A failed validation runs the delete again for the order. If that also fails, its
                ' error is returned in place of the validation message.
                procResult = Common.Helpers.APSV.DataLayer.UndoDispatchApprovalImport_Delete.Execute(fld.DispatchOrderID)
                If Not procResult.Success Then Return New CustomMethodError(procResult)

                Return New CustomMethodError($"An error occurred while validating the import:{vbCrLf}{vbCrLf}{checkResult.ErrorMessage}")
            End If

            Dim validImportCacheItem = Common.Helpers.APSV.DataLayer.UndoDispatchApproval_ValidImport.Get(fld.DispatchOrderID)
            If Not validImportCacheItem.Success Then Return New Common.Structures.CustomMethodError(validImportCacheItem)

            Dim invalidImportCacheItem = Common.Helpers.APSV.DataLayer.UndoDispatchApproval_InvalidImport.Get(fld.DispatchOrderID)
            If Not invalidImportCacheItem.Success Then Return New Common.Structures.CustomMethodError(invalidImportCacheItem)

            ' Example: 0 valid and 0 invalid rows gives the empty-file error, 3 valid and 2
            ' invalid shows the counts in a message box, and 5 valid and 0 invalid shows nothing.
            ' Every case except the empty file still returns success.
            Dim validRows = validImportCacheItem.Data.Rows.Count
            Dim invalidRows = invalidImportCacheItem.Data.Rows.Count

            ' ShowValidImportCheckResults
            If validRows = 0 OrElse invalidRows > 0 Then
                If invalidRows = 0 Then Return New CustomMethodError("This file is empty")

                Dim message As String = $"Error(s) occurred while importing this file:{vbCrLf}{vbCrLf}"

                message &= $"{validRows} valid row(s){vbCrLf}"

                message &= $"{invalidRows} invalid row(s){vbCrLf}{vbCrLf}All invalid row(s) must be resolved or discarded before Repat Asset Decision can be removed from the Asset(s)."
                WinForms.Helpers.MessageBoxHelper.ShowOK(message, True)

            End If
            Return New CustomMethodSuccess()

        End Function

        Private Function SaveRow(ByVal recordNo As Integer, importRow As DataRow) As GALROREN.Common.Helpers.FileImportHelper.Model.SaveRowResult
            ' Called by the import helper for each row read. It only reports the row number and
            ' returns a result built with True.
            UpdateProgress($"Row(s) imported: {recordNo}")
            Return New GALROREN.Common.Helpers.FileImportHelper.Model.SaveRowResult(Nothing, True)

        End Function

        Private Sub UpdateProgress(message As String)
            _cfg.Fields.ImportProgressTextBox.Value = message
            ' DoEvents processes pending window messages, so the new text is painted before the
            ' next long step begins.
            Application.DoEvents()
            Return
        End Sub

    End Class

End Namespace
