' Runs the transfer asset import for one sales order. It asks for an .xlsx file, clears rows
' staged earlier for the order, reads the sheet into a table and stamps each row with the order
' ID. It then bulk copies the table into a staging table and has the data layer validate it and
' return the valid and invalid lines. A failing step returns an error result and skips the steps
' after it. Progress text is pushed to the screen's progress box throughout, and each row read
' calls SaveRow to show a running count.
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace ExcelImport_SalesOrderTransferLine.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' These column names are used in the import table definition and for the order column added
    ''' after reading.
    ''' </summary>
    Private Const ASSETSERIALNO As String = "AssetSerialNo"
    Private Const ASSETTYPENAME As String = "AssetTypeName"
    Private Const SERVICECONTRACTNAME As String = "ServiceContractName"
    Private Const SALESORDERID As String = "SalesOrderID"

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Returns Cancel when no file is chosen and an error result when any step fails. Otherwise it
    ''' returns Success, even when invalid rows were found and reported.
    ''' </summary>
    Friend Function Import() As ICustomMethodResult
        Dim screenFields = _cfg.Fields

        ' Clears any text left from an earlier run before the file dialog opens.
        UpdateProgress("")

        Dim importFileName As String = MainFormHelpers.ShowOpenFileDialog("Please select a Transfer Asset file to import", Nothing, "Excel Workbook (*.xlsx)|*.xlsx", Nothing)

        If String.IsNullOrEmpty(importFileName) Then
            Return New CustomMethodCancel
        End If

        Dim importFileModel = New FileImportHelper.Model.ImportFileModel(importFileName, Nothing, False, 1, 2)

        ' RowNo, IsValid and ErrorMessage get no header text, unlike the three sheet columns,
        ' whose headers are given.
        importFileModel.AddColumn("RowNo", Nothing, GetType(Integer), Nothing, False)
        importFileModel.AddColumn(ASSETSERIALNO, "Serial No *", GetType(String), 25, True)
        importFileModel.AddColumn(ASSETTYPENAME, "Asset Type *", GetType(String), 25, True)
        importFileModel.AddColumn(SERVICECONTRACTNAME, "Service Contract", GetType(String), 50, False)
        importFileModel.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
        importFileModel.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)

        Dim procResult As ProcResult

        'Remove existing SalesOrderTransferLineImport Data for Consignment Order
        procResult = APSV.DataLayer.SalesOrderTransferLineImport_Delete.Execute(screenFields.SalesOrderID)

        ' The delete runs before the file is read, so the order's earlier staged rows are gone
        ' even if the read later fails.
        If Not procResult.Success Then
            Return New CustomMethodError(procResult)
        End If

        Dim excelImportHelper = New FileImportHelper.ExcelImportHelper(importFileModel)

        ' The helper calls SaveRow for each row it reads, and SaveRow only updates the progress
        ' count.
        Dim fileImportResult As FileImportHelper.Model.FileImportResult = excelImportHelper.Import(AddressOf SaveRow)

        If Not fileImportResult.IsSuccess Then Return New CustomMethodError(fileImportResult.ErrorMessage)

        ' The order ID is not in the sheet, so a column is added and every row is stamped with the
        ' screen's order before the copy.
        excelImportHelper.ImportData.Columns.Add(SALESORDERID, GetType(Integer))

        For Each dr As DataRow In excelImportHelper.ImportData.Rows
            dr.SetField(SALESORDERID, screenFields.SalesOrderID)
        Next

        UpdateProgress("Processing row(s)...")

        fileImportResult = excelImportHelper.SQLBulkCopy("SalesOrderTransferLineImport", Nothing)

        If Not fileImportResult.IsSuccess Then
            Dim errorMessage As String

            ' Two known database messages are matched by their text and replaced with plainer
            ' ones; any other message is shown as it is.
            If fileImportResult.ErrorMessage.Contains("permission was denied on the object") Then
                errorMessage = "This user does not have permission to execute the bulk insert process"
            ElseIf fileImportResult.ErrorMessage.Contains("Execution Timeout Expired") Then
                errorMessage = "The bulk insert process has timed out. Please try again."
            Else
                errorMessage = fileImportResult.ErrorMessage
            End If

            UpdateProgress("Row processing failed")

            Return New CustomMethodError($"{"An error occurred while"} processing row(s):{vbCrLf}{vbCrLf}{errorMessage}")
        End If

        UpdateProgress("Validating import...")

        Dim dbProcResult = APSV.DataLayer.SalesOrderTransferLineImport_Validate.Execute(screenFields.SalesOrderID)

        If Not dbProcResult.Success Then
            UpdateProgress("Import validation failed")

            ' A failed validation removes the staged rows again. If that delete also fails, its
            ' error is returned instead of the validation message.
            procResult = APSV.DataLayer.SalesOrderTransferLineImport_Delete.Execute(screenFields.SalesOrderID)

            If Not procResult.Success Then
                Return New CustomMethodError(procResult)
            End If

            Return New CustomMethodError($"{"An error occurred while"} validating the import:{vbCrLf}{vbCrLf}{dbProcResult.ErrorMessage}")
        End If

        ' Both queries must succeed before their row counts are read.
        Dim validTransferAssetLines = APSV.DataLayer.SalesOrderTransferLine_ValidImport.Get(screenFields.SalesOrderID)

        If Not validTransferAssetLines.Success Then Return New CustomMethodError(validTransferAssetLines)

        Dim invalidTransferAssetLines = APSV.DataLayer.SalesOrderTransferLine_InvalidImport.Get(screenFields.SalesOrderID)

        If Not invalidTransferAssetLines.Success Then Return New CustomMethodError(invalidTransferAssetLines)

        Dim validRowCount As Integer = validTransferAssetLines.Data.Rows.Count
        Dim invalidRowCount As Integer = invalidTransferAssetLines.Data.Rows.Count

        ' With 0 valid and 0 invalid rows, the file counts as empty and an error is returned. With
        ' 3 valid and 2 invalid rows, or 0 valid and 4 invalid, the counts are shown in a message
        ' box and the method still returns Success.
        If validRowCount = 0 OrElse invalidRowCount > 0 Then
            If invalidRowCount = 0 Then Return New CustomMethodError("This file is empty")

            Dim errorMessage = $"Error(s) occurred while importing this file:{vbCrLf}{vbCrLf}{validRowCount} valid row(s){vbCrLf}"

            errorMessage &= $"{invalidRowCount} invalid row(s){vbCrLf}{vbCrLf}All invalid rows must be resolved or discarded before Assets can be added to the Consignment Order."

            MessageBoxHelper.ShowOK(errorMessage, True)
        End If

        Return New CustomMethodSuccess
    End Function

    ' Determines what occurs when a row is saved
    Private Function SaveRow(recordNo As Integer, importRow As DataRow) As FileImportHelper.Model.SaveRowResult
        ' recordNo comes from the helper, so the box shows a running count such as "Rows imported:
        ' 12".
        UpdateProgress($"Rows imported: {recordNo}")

        Return New FileImportHelper.Model.SaveRowResult(True, True)
    End Function

    Private Sub UpdateProgress(message As String)
        _cfg.Fields.ImportProgressTextBox.Value = message

        ' DoEvents lets the form repaint the new text while the import keeps running in this same
        ' call chain.
        Application.DoEvents()
    End Sub

End Class
End Namespace
