' Imports an Excel workbook of serial numbers for the current client and stages it through the
' data layer. Import runs a fixed sequence. It clears the client's staged rows, reads the sheet
' through ExcelImportHelper while SaveRow reports per-row progress, and tags every row with the
' client ID. It then bulk copies the rows into the UndoRepatAssetActionImport table, runs
' server-side validation, and finally fetches the valid and invalid row sets to count them. Each
' failing step stops the sequence with an error result. The status text box is updated between
' steps through UpdateProgress.
Namespace ExcelImport_UndoRepatAssetAction.Editor

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' These names are kept as constants because each one is used in two places: the serial
        ''' column in the file model, and the client column both when it is added and when each row
        ''' sets it.
        ''' </summary>
        Private Const ASSETSERIALNO As String = "AssetSerialNo"
        Private Const OWNERCLIENTID As String = "OwnerClientID"

        Friend Sub New(config As Configuration)
            MyBase.New()
            _cfg = config
        End Sub

        Friend Function Import() As Common.Structures.ICustomMethodResult
            Dim screenFields As Fields = _cfg.Fields

            ' Clears any status left from an earlier run before the file dialog opens.
            UpdateProgress("")

            Dim selectedFile As String = MainFormHelpers.ShowOpenFileDialog("Please select a Undo Repat Assets Action Text file to import", Nothing, "Excel Workbook (*.xlsx)|*.xlsx", Nothing)
            ' A cancelled dialog gives an empty path and returns a cancel result before anything
            ' is sent to the data layer.
            If String.IsNullOrEmpty(selectedFile) Then
                Return New Common.Structures.CustomMethodCancel
            End If

            Dim fileImportModel As New Common.Helpers.FileImportHelper.Model.ImportFileModel(selectedFile, Nothing, False, 1, 2)    'file, worksheet name, checking first row for column names & second row for data
            fileImportModel.AddColumn("RowNo", Nothing, GetType(Integer), Nothing, False)
            fileImportModel.AddColumn(ASSETSERIALNO, "Serial No", GetType(String), 25, False)
            fileImportModel.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
            fileImportModel.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)

            ' The delete runs before the workbook is read. If it fails, the import stops without
            ' reading the file.
            Dim r1 As Common.DAL.Framework.ProcResult = Common.Helpers.APSV.DataLayer.UndoRepatAssetActionImport_Delete.Execute(screenFields.ClientID)
            If Not r1.Success Then Return New Common.Structures.CustomMethodError(r1)

            Dim ih As New Common.Helpers.FileImportHelper.ExcelImportHelper(fileImportModel)
            ' SaveRow only reports progress and accepts every row, so the read rows remain in
            ' ImportData for the bulk copy.
            Dim frr As GALROREN.Common.Helpers.FileImportHelper.Model.FileImportResult = ih.Import(AddressOf SaveRow)
            If Not frr.IsSuccess Then
                Return New Common.Structures.CustomMethodError(frr.ErrorMessage)
            End If

            ' The client column is added after reading, so it is not part of the file model.
            ' SetField(Of Integer?) stores DBNull in every row when ClientID is Nothing.
            ih.ImportData.Columns.Add(OWNERCLIENTID, GetType(Integer))
            For Each row As DataRow In ih.ImportData.Rows
                row.SetField(Of Integer?)(OWNERCLIENTID, screenFields.ClientID)
            Next

            UpdateProgress("Processing row(s)...")

            frr = ih.SQLBulkCopy("UndoRepatAssetActionImport", Nothing)
            If Not frr.IsSuccess Then
                Dim errorMessage As String
                ' Two known failure texts are replaced with readable messages. Any other error is
                ' shown as returned.
                If frr.ErrorMessage.Contains("permission was denied on the object") Then
                    errorMessage = "This user does not have permission to execute the bulk insert process"
                ElseIf frr.ErrorMessage.Contains("Execution Timeout Expired") Then
                    errorMessage = "The bulk insert process has timed out. Please try again."
                Else
                    errorMessage = frr.ErrorMessage
                End If
                UpdateProgress("Row processing failed")
                Return New Common.Structures.CustomMethodError($"An error occurred while processing row(s):" & vbCrLf & vbCrLf & errorMessage)
            End If

            UpdateProgress("Validating import...")
            Dim r2 As Common.DAL.Framework.ProcResult = Common.Helpers.APSV.DataLayer.UndoRepatAssetActionImport_Validate.Execute(screenFields.ClientID)
            ' When validation fails, the staged rows are deleted again. If that delete also fails,
            ' its error is returned instead of the validation error.
            If Not r2.Success Then
                UpdateProgress("Import validation failed")
                r1 = Common.Helpers.APSV.DataLayer.UndoRepatAssetActionImport_Delete.Execute(screenFields.ClientID)
                If Not r1.Success Then Return New Common.Structures.CustomMethodError(r1)

                Return New Common.Structures.CustomMethodError($"An error occurred while validating the import:" & vbCrLf & vbCrLf & r2.ErrorMessage)
            End If

            Dim r3 As Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.Get(screenFields.ClientID)
            If Not r3.Success Then
                Return New Common.Structures.CustomMethodError(r3)
            End If

            Dim r4 As Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_InvalidImport.Get(screenFields.ClientID)
            If Not r4.Success Then
                Return New Common.Structures.CustomMethodError(r4)
            End If

            Dim validRows As Integer = r3.Data.Rows.Count
            Dim invalidRows As Integer = r4.Data.Rows.Count

            ' With 0 valid and 0 invalid rows the result is an "empty" error. With 3 valid and 2
            ' invalid, the counts are shown in a message box and the method still falls through to
            ' success. With valid rows and no invalid ones, it returns success directly.
            If (validRows = 0) OrElse (invalidRows > 0) Then
                If invalidRows = 0 Then
                    Return New Common.Structures.CustomMethodError("This file is empty")
                Else
                    Dim msg As String
                    msg = $"Error(s) occurred while importing this file:" & vbCrLf & vbCrLf & $"{validRows} valid row(s)" & vbCrLf
                    msg += $"{invalidRows} invalid row(s)" & vbCrLf & vbCrLf & "All invalid row(s) must be resolved or discarded before Repat Asset Decision can be removed from the Asset(s)."

                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(msg, True)
                End If
            End If

            Return New Common.Structures.CustomMethodSuccess
        End Function

        ''' <summary>
        ''' Progress callback for each row read, for example "Row(s) imported: 12". It always
        ''' accepts the row.
        ''' </summary>
        Private Function SaveRow(recordNo As Integer, importRow As DataRow) As Common.Helpers.FileImportHelper.Model.SaveRowResult
            UpdateProgress($"Row(s) imported: {recordNo}")
            Return New Common.Helpers.FileImportHelper.Model.SaveRowResult(Nothing, True)
        End Function

        ''' <summary>
        ''' DoEvents lets the form repaint the status box before the next import step blocks again.
        ''' </summary>
        Private Sub UpdateProgress(message As String)
            _cfg.Fields.ImportProgressTextBox.Value = message
            Application.DoEvents()
        End Sub

    End Class

End Namespace
