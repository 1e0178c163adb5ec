' Imports sales order lines from a chosen Excel workbook into a staging table and reports how many
' rows came out valid. Import asks for a file, describes the expected columns and clears earlier
' staged rows for the order. It then reads the sheet, stamps each row with the order id, bulk
' copies the rows into SalesOrderLineImport, runs server-side validation and counts valid and
' invalid rows. SaveRow is the per-row callback, and UpdateProgress writes status text to the
' screen's progress box so the user sees each stage while the import runs on the UI thread.
Imports RalnoRo.WinForms.Helpers

Namespace ExcelImport_SalesOrderLine.Editor
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' These names are used as import column names, and SalesOrderID is also the name of the
        ''' column added and set on every row.
        ''' </summary>
        Private Const ASSETSERIALNO As String = "AssetSerialNo"
        Private Const SUGGESTEDOWNERCLIENTNAME As String = "SuggestedOwnerClientName"
        Private Const ASSETTYPENAME As String = "AssetTypeName"
        Private Const SERVICECONTRACTNAME As String = "ServiceContractName"
        Private Const ASSETMODELNAME As String = "AssetModelName"
        Private Const MANUFACTURERNAME As String = "ManufacturerName"
        Private Const MANUFACTUREYEAR As String = "ManufactureYear"
        Private Const CLIENTPALLETREF As String = "ClientPalletRef"
        Private Const SALESORDERID As String = "SalesOrderID"

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function [Import]() As GALROREN.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                UpdateProgress("")
                Dim filePath As String = MainFormHelpers.ShowOpenFileDialog("Please select a Consignment Asset file to import", Nothing, "Excel Workbook (*.xlsx)|*.xlsx", Nothing)
                ' An empty or missing path returns a cancel result before anything is deleted or
                ' read.
                If String.IsNullOrEmpty(filePath) Then
                    Return New GALROREN.Common.Structures.CustomMethodCancel()
                End If
                Dim importFile As New GALROREN.Common.Helpers.FileImportHelper.Model.ImportFileModel(filePath, Nothing, False, 1, 2)
                importFile.AddColumn("RowNo", Nothing, GetType(Integer), Nothing, False)
                ' Only the serial number column passes True as the last argument, and its heading
                ' also carries the asterisk.
                importFile.AddColumn(ASSETSERIALNO, "Serial No *", GetType(String), 25, True)
                importFile.AddColumn(SUGGESTEDOWNERCLIENTNAME, "Suggested Owner", GetType(String), 50, False)
                importFile.AddColumn(ASSETTYPENAME, "Asset Type", GetType(String), 25, False)
                importFile.AddColumn(ASSETMODELNAME, "Model", GetType(String), 50, False)
                importFile.AddColumn(MANUFACTURERNAME, "Manufacturer", GetType(String), 50, False)
                importFile.AddColumn(MANUFACTUREYEAR, "Year of Manufacture", GetType(Integer), Nothing, False)
                importFile.AddColumn(SERVICECONTRACTNAME, "Service Contract", GetType(String), 50, False)
                importFile.AddColumn(CLIENTPALLETREF, "Client Pallet Ref", GetType(String), 25, False)
                importFile.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
                importFile.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)

                ' Staged rows for this order are cleared first so the later counts reflect only
                ' this file. A failed delete stops the import before the file is read.
                Dim procResultDel As GALROREN.Common.DAL.Framework.ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineImport_Delete.Execute(.SalesOrderID)
                If procResultDel.Success = False Then
                    Return New GALROREN.Common.Structures.CustomMethodError(procResultDel)
                End If

                Dim importHelper As New GALROREN.Common.Helpers.FileImportHelper.ExcelImportHelper(importFile)
                ' SaveRow accepts every row, so Import fails only on errors the helper itself
                ' reports.
                Dim importResult = importHelper.Import(AddressOf SaveRow)
                If Not importResult.IsSuccess Then
                    Return New GALROREN.Common.Structures.CustomMethodError(importResult.ErrorMessage)
                End If

                ' The order id is not a sheet column, so it is added to the imported table and set
                ' on each row before the bulk copy.
                importHelper.ImportData.Columns.Add(SALESORDERID, GetType(Integer))

                For Each row As DataRow In importHelper.ImportData.Rows
                    row.SetField(Of Integer?)(SALESORDERID, .SalesOrderID)
                Next

                UpdateProgress("Processing row(s)...")
                importResult = importHelper.SQLBulkCopy("SalesOrderLineImport", Nothing)

                If Not importResult.IsSuccess Then
                    Dim errorMessage As String
                    ' Known server error texts are replaced with shorter messages. Any other text
                    ' is shown as it is.
                    If importResult.ErrorMessage.Contains("permission was denied on the object") Then
                        errorMessage = "This user does not have permission to execute the bulk insert process"
                    ElseIf importResult.ErrorMessage.Contains("Execution Timeout Expired") Then
                        errorMessage = "The bulk insert process has timed out. Please try again."
                    Else
                        errorMessage = importResult.ErrorMessage
                    End If
                    UpdateProgress("Row processing failed")
                    Return New GALROREN.Common.Structures.CustomMethodError($"An error occurred while processing row(s):{vbNewLine}{vbNewLine}{errorMessage}")
                End If

                UpdateProgress("Validating import...")
                Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineImport_Validate.Execute(.SalesOrderID)
                If Not procResult.Success Then
                    UpdateProgress("Import validation failed")
                    ' A failed validation also clears the staged rows. If that delete fails, its
                    ' error is returned instead of the validation error.
                    procResultDel = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineImport_Delete.Execute(.SalesOrderID)
                    If procResultDel.Success = False Then
                        Return New GALROREN.Common.Structures.CustomMethodError(procResultDel)
                    End If
                    Return New GALROREN.Common.Structures.CustomMethodError($"An error occurred while validating the import:{vbNewLine}{vbNewLine}{procResult.ErrorMessage}")
                End If

                Dim validProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ValidImport.Get(.SalesOrderID)
                If Not validProcResult.Success Then
                    Return New GALROREN.Common.Structures.CustomMethodError(validProcResult)
                End If

                Dim invalidProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidImport.Get(.SalesOrderID)
                If Not invalidProcResult.Success Then
                    Return New GALROREN.Common.Structures.CustomMethodError(invalidProcResult)
                End If

                Dim validCount As Integer = validProcResult.Data.Rows.Count
                Dim invalidCount As Integer = invalidProcResult.Data.Rows.Count
                ' A file with 0 valid and 0 invalid rows returns the empty-file error. Any invalid
                ' rows show a summary box but still return success; for example, 8 valid and 2
                ' invalid rows shows both counts. Valid rows with no invalid ones return success
                ' with no message.
                If validCount = 0 OrElse invalidCount > 0 Then
                    If invalidCount = 0 Then
                        Return New GALROREN.Common.Structures.CustomMethodError("This file is empty")
                    End If
                    Dim message As String
                    message = $"Error(s) occurred while importing this file:{vbNewLine}{vbNewLine}{validCount} valid row(s){vbNewLine}"
                    message &= $"{invalidCount} invalid row(s){vbNewLine}{vbNewLine}All invalid rows must be resolved or discarded before Assets can be added to the Consignment Order."
                    MessageBoxHelper.ShowOK(message, True)
                End If

                Return New GALROREN.Common.Structures.CustomMethodSuccess()
            End With
        End Function

        Private Function SaveRow(recordNo As Integer, importRow As DataRow) As GALROREN.Common.Helpers.FileImportHelper.Model.SaveRowResult
            ' Called once per read row with its record number, so the box shows a running count.
            UpdateProgress($"Rows imported: {recordNo}")
            Return New GALROREN.Common.Helpers.FileImportHelper.Model.SaveRowResult(Nothing, True)
        End Function

        Private Sub UpdateProgress(message As String)
            _cfg.Fields.ImportProgressTextBox.Value = message
            ' DoEvents lets pending window messages run, so the new text is painted while the
            ' import keeps the UI thread busy.
            Application.DoEvents()
        End Sub

    End Class
End Namespace
