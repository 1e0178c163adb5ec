' Saves a new repat asset action and then imports an Excel list of serial numbers against it.
' Main_Save disables the Save and Cancel buttons, saves the record, stores the returned ID in the
' shared Fields and then calls Import. Import reads the workbook, stamps every row with that ID
' and bulk copies the rows into the RepatAssetActionImport table. A stored procedure then
' validates them, and two queries count the valid and invalid rows. UpdateProgress writes status
' text to a form field throughout.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.FileImportHelper
Imports GALROREN.Common.Helpers.FileImportHelper.Base.FileImportHelper
Imports GALROREN.Common.Helpers.FileImportHelper.Model
Imports GALROREN.Common.Structures
Imports System.ComponentModel

Namespace RepatAssetAction.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Declarations"

    ''' <summary>
    ''' Supplies Fields, the form state shared by all methods here. Main_Save writes
    ''' RepatAssetActionID into it and Import reads it back, so Import only has meaning after a
    ''' successful save.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    'Note: These cols are drastically truncated for performance in Excel.
    '      If any are enlarged here, they must also be enlarged in:
    '      GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetActionImport, RepatAssetActionImport_Delete and RepatAssetActionImport_Validate
    Private Const ASSETSERIALNO As String = "AssetSerialNo"
    ''' <summary>
    ''' This column does not come from the file; Import adds it after reading, and the bulk copy
    ''' carries it into the staging table.
    ''' </summary>
    Private Const REPATASSETACTIONID As String = "RepatAssetActionID"

#End Region 'Declarations

#Region "Constructors"

    Friend Sub New(config As Configuration)
        MyBase.New()
        _cfg = config
    End Sub

#End Region 'Constructors

#Region "Private Methods"

    Private Function Import() As ICustomMethodResult
        Dim flds As Fields = _cfg.Fields

        UpdateProgress("")

        Dim fileName As String = MainFormHelpers.ShowOpenFileDialog("Please select a Repat Assets Action Text file to import",
                                                                    extensionList:="Excel Workbook (*.xlsx)|*.xlsx")
        ' A cancelled dialog returns here, and nothing in this method removes the record Main_Save
        ' has already saved.
        If String.IsNullOrEmpty(fileName) Then Return New CustomMethodCancel

        ' No header row is given and reading starts at row 1, so the first sheet row is treated as
        ' data. Only Serial No is mapped to a source heading, capped at 25 characters in line with
        ' the truncation note above.
        Dim importModel As ImportFileModel = New ImportFileModel(fileName, headerRowNo:=Nothing, startRowNo:=1)
        importModel.AddColumn("RowNo", Nothing, GetType(Integer))
        importModel.AddColumn(ASSETSERIALNO, "Serial No", GetType(String), 25)
        importModel.AddColumn("IsValid", Nothing, GetType(Boolean))
        importModel.AddColumn("ErrorMessage", Nothing, GetType(String))

        Dim importer As GALROREN.Common.Helpers.FileImportHelper.ExcelImportHelper = New ExcelImportHelper(importModel)
        ' SaveRow is called once for each row read, only to report progress.
        Dim result As FileImportResult = importer.Import(AddressOf SaveRow)

        If Not result.IsSuccess Then Return New CustomMethodError(result.ErrorMessage)

        ' Every row gets the same ID, so the validate, delete and query procedures can find this
        ' batch by ID alone.
        importer.ImportData.Columns.Add(REPATASSETACTIONID, GetType(Integer))

        For Each dr As DataRow In importer.ImportData.Rows
            dr.SetField(Of Integer?)(REPATASSETACTIONID, flds.RepatAssetActionID)
        Next

        UpdateProgress("Processing row(s)...")

        result = importer.SQLBulkCopy("RepatAssetActionImport")

        If Not result.IsSuccess Then
            Dim errMsg As String

            ' Two known server errors are matched by substring and given friendlier wording; any
            ' other message is shown as it came back.
            If result.ErrorMessage.Contains("permission was denied on the object") Then
                errMsg = "This user does not have permission to execute the bulk insert process"
            ElseIf result.ErrorMessage.Contains("Execution Timeout Expired") Then
                errMsg = "The bulk insert process has timed out. Please try again."
            Else
                errMsg = result.ErrorMessage
            End If

            UpdateProgress("Row processing failed")
            Return New CustomMethodError($"An error occurred while processing row(s):{vbNewLine}{vbNewLine}{errMsg}")
        End If

        UpdateProgress("Validating import...")

        Dim procResult As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetActionImport_Validate.Execute(flds.RepatAssetActionID)
        If Not procResult.Success Then
            UpdateProgress("Import validation failed")

            ' Deleting the staged rows for this ID means a later retry does not meet leftovers. If
            ' the delete itself fails, its error is returned instead of the validation error.
            Dim procResult2 As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetActionImport_Delete.Execute(flds.RepatAssetActionID)
            If Not procResult2.Success Then Return New CustomMethodError(procResult2)

            Return New CustomMethodError($"An error occurred while validating the import:{vbNewLine}{vbNewLine}{procResult.ErrorMessage}")
        End If

        Dim validDT As CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.Get(flds.RepatAssetActionID)
        If Not validDT.Success Then Return New CustomMethodError(validDT)

        Dim invalidDT As CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_InvalidImport.Get(flds.RepatAssetActionID)
        If Not invalidDT.Success Then Return New CustomMethodError(invalidDT)

        Dim valid As Integer = validDT.Data.Rows.Count
        Dim invalid As Integer = invalidDT.Data.Rows.Count

        ' For example, 10 valid and 0 invalid returns success silently. 0 valid and 0 invalid
        ' returns the empty-file error. 8 valid and 2 invalid shows the message box but still
        ' returns success.
        If valid = 0 OrElse invalid > 0 Then
            If invalid = 0 Then Return New CustomMethodError("This file is empty")

            Dim msg As String = $"Error(s) occurred while importing this file:{vbNewLine & vbNewLine}{valid} valid row(s){vbNewLine}"
            msg &= $"{invalid} invalid row(s){vbNewLine & vbNewLine}All invalid rows must be resolved or discarded before Action Text can be added to Assets."
            MessageBoxHelper.ShowOK(msg, True)
        End If

        Return New CustomMethodSuccess

    End Function

    ''' <summary>
    ''' The returned result reports success for each row without saving anything, so every row read
    ''' goes on to the bulk copy.
    ''' </summary>
    Private Function SaveRow(recordNo As Integer, importRow As DataRow) As SaveRowResult
        'This function must always be passed in as a delegate to Import because we don't want the SaveRow function to do anything,
        'other than keep track of how many rows have been imported, because the data will be validated by a SQL proc that is
        'subsequently executed

        UpdateProgress($"Rows imported: {recordNo}")

        Return New SaveRowResult(Nothing, True)
    End Function

    Private Sub UpdateProgress(message As String)
        Dim flds As Fields = _cfg.Fields
        flds.ImportProgressTextBox.Value = message
        ' DoEvents lets the text box repaint during the synchronous import. It also processes
        ' other pending UI events, such as button clicks.
        Application.DoEvents()
    End Sub

#End Region 'Private Methods

#Region "public Methods"

    Friend Function Main_Save() As ICustomMethodResult
        Dim flds As Fields = _cfg.Fields
        'By definition this method can be called once and once only during the Add process.
        'It must be called in both the Save and SaveAndAdd menu Handlers.

        MousePointerHelper.ShowUIHourGlass()

        ' The buttons are disabled before any work starts, so a click handled during DoEvents
        ' cannot start a second save or cancel mid-import.
        flds.MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
        flds.MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
        flds.MainSaveButton.ControlPermissions.ApplyPermissionType()
        flds.MainCancelButton.ControlPermissions.ApplyPermissionType()

        Dim saveResult As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction.Save(CStr(flds.ActionTextTextBox.Value), flds.OwnerClientIDComboBox.SelectedValue, Nothing, flds.ClaimOwnershipYNAnswerIDComboBox.SelectedValue)

        If Not saveResult.Success Then
            MousePointerHelper.HideUIHourGlass()

            flds.MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
            flds.MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
            flds.MainSaveButton.ControlPermissions.ApplyPermissionType()
            flds.MainCancelButton.ControlPermissions.ApplyPermissionType()

            Return New CustomMethodError(saveResult)
        End If

        ' The ID must be stored before Import runs, because Import and every procedure it calls
        ' use it.
        flds.RepatAssetActionID = saveResult.ReturnValue

        Dim result As ICustomMethodResult = Import()

        MousePointerHelper.HideUIHourGlass()

        ' The buttons are re-enabled so the user can try again. The saved record is not rolled
        ' back here.
        If Not result.Success Then
            flds.MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
            flds.MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
            flds.MainSaveButton.ControlPermissions.ApplyPermissionType()
            flds.MainCancelButton.ControlPermissions.ApplyPermissionType()

            ' Import's own failures carry messages, while a cancelled dialog may have none, so a
            ' message box is shown only when there is text.
            If result.HasMessage Then MessageBoxHelper.ShowOK(result.UserMessage)
            Return result
        End If

        Return New CustomMethodSuccess

    End Function

#End Region 'Public Methods

End Class
End Namespace
