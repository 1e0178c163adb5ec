' Imports a workbook of asset serial numbers into a service contract's staging table, then has the
' database validate the rows and reports how many are valid and invalid. Import clears earlier
' staging rows for the contract and reads the sheet through the import helper, with SaveRow as a
' per-row callback. It stamps each row with the contract id and remove flag, bulk-copies the rows
' to ServiceContractItemImport, runs validation and reads back the valid and invalid row sets. The
' configuration passed to the constructor supplies the contract id, the spawn parameters and the
' progress field.
Namespace ExcelImport_ServiceContractItem.Editor
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Column names shared by the import model and the columns added to ImportData before the
        ''' bulk copy.
        ''' </summary>
        Private Const ASSETSERIALNO As String = "AssetSerialNo"
        Private Const ASSETTYPENAME As String = "AssetTypeName"
        Private Const SERVICECONTACTID As String = "ServiceContractID"
        Private Const ISREMOVE As String = "IsRemove"

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function Import() As Common.Structures.ICustomMethodResult
            Dim f = _cfg.Fields
            UpdateProgress("")

            Dim fileName As String = MainFormHelpers.ShowOpenFileDialog("Please select a Quarantine Asset file to import", Nothing, "Excel Workbook (*.xlsx)|*.xlsx", Nothing)
            ' A cancelled dialog returns before the delete below runs, so staging rows from an
            ' earlier run are kept.
            If String.IsNullOrEmpty(fileName) Then
                Return New Common.Structures.CustomMethodCancel
            End If

            Dim fileImport As New Common.Helpers.FileImportHelper.Model.ImportFileModel(fileName, Nothing, False, 1, 2)
            ' RowNo, IsValid and ErrorMessage have no header text, and Serial No is the only
            ' column with True as the last argument.
            fileImport.AddColumn("RowNo", Nothing, GetType(Integer), Nothing, False)
            fileImport.AddColumn(ASSETSERIALNO, "Serial No *", GetType(String), 25, True)
            fileImport.AddColumn(ASSETTYPENAME, "Asset Type", GetType(String), 25, False)
            fileImport.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
            fileImport.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)

            'get a clean start
            Dim result As Common.DAL.Framework.ProcResult = Common.Helpers.APSV.DataLayer.ServiceContractItemImport_Delete.Execute(f.ServiceContractID)
            ' If the delete fails, the file is never read, so new rows are not mixed with
            ' leftovers.
            If Not result.Success Then
                Return New Common.Structures.CustomMethodError(result)
            End If

            Dim importHelper As New Common.Helpers.FileImportHelper.ExcelImportHelper(fileImport)
            ' SaveRow accepts every record, so rows are only rejected later, by the validate
            ' procedure.
            Dim rRes = importHelper.Import(AddressOf SaveRow)
            If Not rRes.IsSuccess Then
                Return New Common.Structures.CustomMethodError(rRes.ErrorMessage)
            End If

            'add data columns and populate values to be imported into the bulk import table
            importHelper.ImportData.Columns.Add(SERVICECONTACTID, GetType(Integer))
            importHelper.ImportData.Columns.Add(ISREMOVE, GetType(Boolean))
            ' Every row gets the same contract id and remove flag; IsRemove.Value throws
            ' InvalidOperationException if the flag has no value.
            For Each dr As DataRow In importHelper.ImportData.Rows()
                dr.SetField(SERVICECONTACTID, f.ServiceContractID)
                dr.SetField(ISREMOVE, _cfg.SpawnParameters.IsRemove.Value)
            Next

            UpdateProgress("Processing row(s)...")
            rRes = importHelper.SQLBulkCopy("ServiceContractItemImport", Nothing)

            If Not rRes.IsSuccess Then
                Dim errorMessage As String
                ' Two known server messages are replaced with friendlier text; any other error is
                ' shown as it came back.
                If rRes.ErrorMessage.Contains("permission was denied on the object") Then
                    errorMessage = "This user does not have permission to execute the bulk insert process"
                ElseIf rRes.ErrorMessage.Contains("Execution Timeout Expired") Then
                    errorMessage = "The bulk insert process has timed out. Please try again."
                Else
                    errorMessage = rRes.ErrorMessage
                End If
                UpdateProgress("Row processing failed")
                Return New Common.Structures.CustomMethodError($"{"An error occurred while"} processing row(s):{vbCrLf}{vbCrLf}{errorMessage}")
            End If

            UpdateProgress("Validating import...")

            Dim validateResult As Common.DAL.Framework.ProcResult = Common.Helpers.APSV.DataLayer.ServiceContractItemImport_Validate.Execute(f.ServiceContractID)
            If Not validateResult.Success Then
                UpdateProgress("Import validation failed")
                ' Staging rows are cleared again after a failed validation; if this delete also
                ' fails, its error is returned instead of the validation error.
                result = Common.Helpers.APSV.DataLayer.ServiceContractItemImport_Delete.Execute(f.ServiceContractID)
                If Not result.Success Then
                    Return New Common.Structures.CustomMethodError(result)
                End If

                Return New Common.Structures.CustomMethodError($"{"An error occurred while"} validating the import:{vbCrLf}{vbCrLf}{validateResult.ErrorMessage}")
            End If

            Dim validImport As Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.ServiceContractItem_ValidImport.Get(f.ServiceContractID)
            If Not validImport.Success Then
                Return New Common.Structures.CustomMethodError(validImport)
            End If

            Dim invalidImport As Common.DAL.Framework.CacheItem = Common.Helpers.APSV.DataLayer.ServiceContractItem_InvalidImport.Get(f.ServiceContractID)
            If Not invalidImport.Success Then
                Return New Common.Structures.CustomMethodError(invalidImport)
            End If

            Dim validCount = validImport.Data.Rows.Count
            Dim invalidCount = invalidImport.Data.Rows.Count
            ' For example, 0 valid and 0 invalid gives "This file is empty", and 5 valid with 2
            ' invalid shows the counts and then still returns success. 0 valid with 3 invalid also
            ' returns success after the message, while 5 valid with 0 invalid succeeds with no
            ' message.
            If validCount = 0 OrElse invalidCount > 0 Then
                If invalidCount = 0 Then
                    Return New Common.Structures.CustomMethodError("This file is empty")
                End If

                Dim message As String = $"Error(s) occurred while importing this file:{vbCrLf}{vbCrLf}{validCount} valid row(s){vbCrLf}"
                ' GetValueOrDefault treats a missing flag as False, which selects the "added to"
                ' wording.
                message &= $"{invalidCount} invalid row(s){vbCrLf}{vbCrLf}All invalid rows must be corrected in Excel or discarded before Quarantine Assets can be {If(_cfg.SpawnParameters.IsRemove.GetValueOrDefault(), "removed from", "added to")} the Service Contract."
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(message, True)
            End If

            Return New Common.Structures.CustomMethodSuccess()
        End Function

        Private Function SaveRow(recordNo As Integer, importRow As System.Data.DataRow) As Common.Helpers.FileImportHelper.Model.SaveRowResult
            UpdateProgress($"Rows imported: {recordNo}")
            ' CStr(True) passes the string "True".
            Return New Common.Helpers.FileImportHelper.Model.SaveRowResult(CStr(True), True)
        End Function

        Private Sub UpdateProgress(message As String)
            _cfg.Fields.ImportProgressTextBox.Value = message
            ' DoEvents processes pending window messages so the new text repaints during long
            ' steps, and it also lets other UI input run mid-import.
            Application.DoEvents()
        End Sub


    End Class
End Namespace
