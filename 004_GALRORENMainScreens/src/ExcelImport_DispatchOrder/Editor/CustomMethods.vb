' Imports dispatch-order asset serial numbers from an .xlsx workbook into a database staging
' table, then has the data layer validate them. Import picks the file, clears earlier staged rows
' for the order and reads the sheet through ExcelImportHelper, with SaveRow as the per-row
' callback. It then stamps each row with the DispatchOrderID, bulk-copies the rows into
' DispatchOrderImport and runs validation. Finally it counts valid and invalid rows to choose
' between an empty-file error, a warning message box, or plain success. UpdateProgress reports
' each stage in the progress text box.
Imports RalnoRo.DMS.Helpers
Imports RalnoRo.WinForms
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ExcelImport_DispatchOrder.Editor
Public Class CustomMethods
    Inherits Base.CustomMethods

    Private ReadOnly _cfg As Configuration
    Private Const ASSETSERIALNO As String = "AssetSerialNo"
    Private Const DISPATCHORDERID As String = "DispatchOrderID"

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function Import() As ICustomMethodResult

        With _cfg.Fields

            ' Clears any message left from a previous run.
            UpdateProgress("")

            Dim fileName = MainFormHelpers.ShowOpenFileDialog("Please select a Dispatch Order Asset file to import",
                                                              Nothing, "Excel Workbook (*.xlsx)|*.xlsx")

            ' A dismissed dialog gives no file name, so a cancel result is returned before any
            ' staged rows are deleted.
            If String.IsNullOrEmpty(fileName) Then
                Return New CustomMethodCancel()
            End If

            Dim importFileModel = New Common.Helpers.FileImportHelper.Model.ImportFileModel(fileName, Nothing, False, 1, 2)

            ' RowNo, IsValid and ErrorMessage have no header name, while AssetSerialNo is read
            ' from the "Serial No *" header.
            importFileModel.AddColumn("RowNo", Nothing, GetType(Integer))
            importFileModel.AddColumn(ASSETSERIALNO, "Serial No *", GetType(String), 25, True)
            importFileModel.AddColumn("IsValid", Nothing, GetType(Boolean))
            importFileModel.AddColumn("ErrorMessage", Nothing, GetType(String))

            'All records of importTitle must be deleted before attempting to add to the database.
            Dim importDelete = Common.Helpers.APSV.DataLayer.DispatchOrderImport_Delete.Execute(.DispatchOrderID)

            ' Stops before reading the file if the old rows could not be cleared, so new rows are
            ' never added alongside stale ones.
            If Not importDelete.Success Then
                Return New CustomMethodError(importDelete)
            End If

            Dim importHelper = New Common.Helpers.FileImportHelper.ExcelImportHelper(importFileModel)
            ' SaveRow only reports progress and accepts each row; the rows reach the database
            ' later in a single bulk copy.
            Dim importResult As Common.Helpers.FileImportHelper.Model.FileImportResult = importHelper.Import(AddressOf SaveRow)

            If Not importResult.IsSuccess Then
                Return New CustomMethodError(importResult.ErrorMessage)
            End If

            ' The workbook has no order column, so DispatchOrderID is added after reading. Every
            ' row gets the same ID, which the later delete, validate and fetch calls use as their
            ' key.
            importHelper.ImportData.Columns.Add(DISPATCHORDERID, GetType(Integer))

            For Each row As DataRow In importHelper.ImportData.Rows
                row.SetField(DISPATCHORDERID, .DispatchOrderID)
            Next

            UpdateProgress("Processing row(s)...")

            'Create a record for each row in the import file in the bulk insert table using the table adapter
            importResult = importHelper.SQLBulkCopy("DispatchOrderImport")

            If Not importResult.IsSuccess Then

                Dim errorMessage As String
                ' Two known server messages are matched by substring and replaced with friendlier
                ' text; any other message is shown unchanged.
                If importResult.ErrorMessage.Contains("permission was denied on the object") Then
                    errorMessage = "This user does not have permission to execute the bulk insert process"
                ElseIf importResult.ErrorMessage.Contains("Execution Timeout Expired") Then
                    errorMessage = "The bulk insert process has timed out. Please try again."
                Else
                    errorMessage = importResult.ErrorMessage
                End If

                UpdateProgress("Row processing failed")
                Return New CustomMethodError($"An error occurred while processing row(s):{vbCrLf}{vbCrLf}{errorMessage}")

            End If

            UpdateProgress("Validating import...")
            Dim dispatchOrderImportValidate = Common.Helpers.APSV.DataLayer.DispatchOrderImport_Validate.Execute(.DispatchOrderID)

            ' When validation fails, the staged rows are deleted again. A failure of that delete
            ' is returned instead of the validation error.
            If Not dispatchOrderImportValidate.Success Then
                UpdateProgress("Import validation failed")

                'one or more records of importTitle must be deleted before attempting to add to the database.
                importDelete = Common.Helpers.APSV.DataLayer.DispatchOrderImport_Delete.Execute(.DispatchOrderID)

                If Not importDelete.Success Then
                    Return New CustomMethodError(importDelete)
                End If

                Return New CustomMethodError($"An error occurred while validating the import:{vbCrLf}{vbCrLf}{dispatchOrderImportValidate.ErrorMessage}")

            End If

            ' Valid and invalid rows are fetched separately, and only their row counts are used
            ' below.
            Dim resultValid = Common.Helpers.APSV.DataLayer.DispatchOrder_ValidImport.Get(.DispatchOrderID)

            If Not resultValid.Success Then
                Return New CustomMethodError(resultValid)
            End If

            Dim resultInvalid = Common.Helpers.APSV.DataLayer.DispatchOrder_InvalidImport.Get(.DispatchOrderID)

            If Not resultInvalid.Success Then
                Return New CustomMethodError(resultInvalid)
            End If

            Dim validRowCount = resultValid.Data.Rows.Count
            Dim invalidRowCount = resultInvalid.Data.Rows.Count

            ' With 0 valid and 0 invalid rows, the empty-file error is returned. With 0 valid and
            ' 3 invalid, or 5 valid and 2 invalid, the counts are shown and success is still
            ' returned. With 5 valid and 0 invalid, success is returned silently.
            If validRowCount = 0 OrElse invalidRowCount > 0 Then

                If invalidRowCount = 0 Then
                    Return New CustomMethodError($"This file is empty")
                End If

                Dim resultMessage = $"Error(s) occurred while importing this file:{vbCrLf}{vbCrLf}{validRowCount} valid row(s){vbCrLf}"

                resultMessage &= $"{invalidRowCount} invalid row(s){vbCrLf}{vbCrLf}All invalid rows must be resolved or discarded before Assets can be added to the Dispatch Order."

                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(resultMessage, True)

            End If

            ' Success lets Main_PreSave_Action succeed, so the editor sets the OK result or
            ' reinitialises even after invalid rows were reported.
            Return New CustomMethodSuccess

        End With

    End Function

    ''' <summary>
    ''' Has the callback signature that ExcelImportHelper.Import takes; recordNo feeds the running
    ''' progress count.
    ''' </summary>
    Private Function SaveRow(recordNo As Integer, importRow As DataRow) As Common.Helpers.FileImportHelper.Model.SaveRowResult
        UpdateProgress($"Rows imported: {recordNo}")
        Return New Common.Helpers.FileImportHelper.Model.SaveRowResult(Nothing, True)
    End Function

    Private Sub UpdateProgress(message As String)
        _cfg.Fields.ImportProgressTextBox.Value = message
        ' Lets the form repaint the text box while the import runs on the UI thread; other queued
        ' input can also be processed mid-import.
        Application.DoEvents()
    End Sub

End Class

End Namespace
