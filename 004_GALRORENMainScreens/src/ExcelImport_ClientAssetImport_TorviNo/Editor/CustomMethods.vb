' Runs the TorviNo asset spreadsheet import. It picks an .xlsx file, reads Serial Number and Asset
' Type through ExcelImportHelper, stamps each row with the screen's ClientID, and bulk-copies the
' rows into the ClientAssetImport_TorviNo table. It then validates the table and counts the valid
' and invalid rows. The table is cleared by the delete procedure before reading and again if
' validation fails. UpdateProgress writes each stage to ImportProgressTextBox. Main_PreSave_Action
' treats the returned result's Success as whether the save completed.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.RENNONOR
Imports GALROREN.Common.Helpers.FileImportHelper
Imports GALROREN.Common.Helpers.FileImportHelper.Model
Imports GALROREN.Common.Structures

Namespace ExcelImport_ClientAssetImport_TorviNo.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Variables"

    Private ReadOnly _cfg As Configuration
    Private Const CLIENTID As String = "ClientID"
    Private Const SERIALNUMBER As String = "SerialNumber"
    Private Const ASSETTYPE As String = "AssetType"

#End Region

#Region "Methods"

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function Import() As ICustomMethodResult
        Dim fields = _cfg.Fields
        UpdateProgress("")

        Dim selectedFilePath = MainFormHelpers.ShowOpenFileDialog("Please select a TorviNo Limited Asset file to import",
                                                          Nothing, "Excel Workbook (*.xlsx)|*.xlsx", Nothing)
        ' A dismissed dialog returns a cancel result before anything is deleted from the table.
        If String.IsNullOrEmpty(selectedFilePath) Then Return New CustomMethodCancel

        Dim importFileModel As _
 New ImportFileModel(selectedFilePath, Nothing, False,
 1, 2)
        importFileModel.AddColumn("RowNo", Nothing, GetType(Integer), Nothing, False)
        importFileModel.AddColumn(SERIALNUMBER, "Serial Number", GetType(String), 250, True)
        importFileModel.AddColumn(ASSETTYPE, "Asset Type", GetType(String), 250, True)
        importFileModel.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
        importFileModel.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)

        ' Clearing the table first keeps rows from an earlier import out of this run. If the
        ' delete fails, the file is never read.
        Dim result = DataLayer.ClientAssetImport_TorviNo_Delete.Execute()
        If Not result.Success Then Return New CustomMethodError(result)

        Dim importHelper = New ExcelImportHelper(importFileModel)
        ' The helper calls SaveRow once per row read.
        Dim saveResult = importHelper.Import(New FileImportHelper.Base.FileImportHelper.SaveRowDelegate(AddressOf SaveRow))
        If Not saveResult.IsSuccess Then Return New CustomMethodError(saveResult.ErrorMessage)

        ' ClientID is not in the spreadsheet, so it is added after reading and every row gets the
        ' same value. When ClientID has no value, SetField stores DBNull.
        importHelper.ImportData.Columns.Add(CLIENTID, GetType(Integer))
        For Each row As DataRow In importHelper.ImportData.Rows
            row.SetField(CLIENTID, fields.ClientID)
        Next

        UpdateProgress("Processing row(s)...")
        saveResult = importHelper.SQLBulkCopy("ClientAssetImport_TorviNo", Nothing)
        If Not saveResult.IsSuccess Then
            Dim errorMessage As String
            ' Two known server error texts are matched by substring and replaced with friendlier
            ' wording. Any other text, or a reworded server message, passes through unchanged.
            If saveResult.ErrorMessage.Contains("permission was denied on the object") Then
                errorMessage = "This user does not have permission to execute the bulk insert process"
            ElseIf saveResult.ErrorMessage.Contains("Execution Timeout Expired") Then
                errorMessage = "The bulk insert process has timed out. Please try again."
            Else
                errorMessage = saveResult.ErrorMessage
            End If
            UpdateProgress("Row processing failed")
            ' For example, this produces "An error occurred while processing row(s):", then two
            ' line breaks, then the mapped message.
            Return New CustomMethodError(String.Format("{0} processing row(s):{1}{2}{3}",
                                  "An error occurred while",
                                  vbNewLine,
                                  vbNewLine,
                                  errorMessage))
        End If

        UpdateProgress("Validating import...")
        Dim validateResult = DataLayer.ClientAssetImport_TorviNo_Validate.Execute()
        If Not validateResult.Success Then
            UpdateProgress("Import validation failed")
            ' If this cleanup delete also fails, its error is returned instead of the validation
            ' error.
            Dim deleteResult = DataLayer.ClientAssetImport_TorviNo_Delete.Execute()
            If Not deleteResult.Success Then Return New CustomMethodError(deleteResult)
            Return New CustomMethodError(String.Format("{0} validating the import:{1}{2}{3}",
                                  "An error occurred while",
                                  vbNewLine,
                                  vbNewLine,
                                  validateResult.ErrorMessage))
        End If

        Dim validRowsResult = DataLayer.ClientAssetImport_TorviNo_ValidImport.Get()
        If Not validRowsResult.Success Then Return New CustomMethodError(validRowsResult)
        Dim invalidRowsResult = DataLayer.ClientAssetImport_TorviNo_InvalidImport.Get()
        If Not invalidRowsResult.Success Then Return New CustomMethodError(invalidRowsResult)
        Dim validRows = validRowsResult.Data.Rows.Count
        Dim invalidRows = invalidRowsResult.Data.Rows.Count
        ' Traced cases: 0 valid and 0 invalid returns "This file is empty". 5 valid and 2 invalid
        ' shows a box with both counts, then still returns success. 0 valid and 3 invalid does the
        ' same. 5 valid and 0 invalid shows nothing.
        If validRows = 0 OrElse invalidRows > 0 Then
            If invalidRows = 0 Then Return New CustomMethodError("This file is empty")

            Dim errorMessage As String = String.Format("Error(s) occurred while importing this file:{0}{1} valid row(s){2}",
                                                       vbNewLine & vbNewLine, validRows, vbNewLine)
            errorMessage &= String.Format("{0} invalid row(s){1}All invalid row(s) must be corrected in Excel or discarded before the TorviNo Limited Asset Owner Library can be updated.", invalidRows, vbNewLine & vbNewLine)

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(errorMessage, True)
        End If

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' The row's contents are ignored and success is always reported, so this callback only drives
    ''' the progress text, e.g. "Rows imported: 12".
    ''' </summary>
    Private Function SaveRow(recordNo As Integer, importRow As System.Data.DataRow) As FileImportHelper.Model.SaveRowResult
        UpdateProgress(String.Format("Rows imported: {0}", recordNo))
        Return New SaveRowResult(CStr(True), True)
    End Function

    Private Sub UpdateProgress(message As String)
        _cfg.Fields.ImportProgressTextBox.Value = message
        ' DoEvents lets the form repaint the new text while the long import steps run on the UI
        ' thread.
        System.Windows.Forms.Application.DoEvents()
    End Sub

#End Region
End Class
End Namespace
