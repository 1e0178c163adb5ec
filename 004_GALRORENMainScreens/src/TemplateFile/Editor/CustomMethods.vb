' Lets the user pick an Excel workbook, uploads it and records the upload on the editor's fields.
' It returns a result object, and BusinessLogic shows the result's message to the user when it
' carries one.
Imports GALROREN.Common.Structures

Namespace TemplateFile.Editor

  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    Friend Function Main_SelectFileButton_Click(sender As System.Object, e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult

      Dim fields As Fields = _cfg.Fields
      Dim attachedFileName As String = MainFormHelpers.ShowOpenFileDialog("Choose file to upload", , "Excel File|*.xlsx", )
      ' When no file name comes back (Nothing or empty), the fields stay unchanged and success is
      ' still returned.
      If attachedFileName IsNot Nothing AndAlso attachedFileName <> "" Then

        Dim fileUploadResult = GALROREN.Common.Helpers.FileUploadHelper.UploadFile(attachedFileName, 5, Nothing, Nothing, Nothing, False, Nothing)

        ' On a critical upload error, the file reference and name are cleared, so Main_IsValid
        ' fails and Save stays disabled until another file is uploaded.
        If fileUploadResult.IsCriticalError Then
          fields.FileRefID = Nothing
          fields.FileNameTextBox.Value = Nothing
          Return New CustomMethodError($"An error occurred while uploading the file, please try again.")
        End If

        'pop these onto the form control fields so we can use them when the file is committed to the System.
        fields.FileRefID = fileUploadResult.FileRefID
        fields.FileNameTextBox.Value = fileUploadResult.FileName
        _cfg.DataBinder.IsDirty = True 'enable UI SaveButton
        _cfg.BusinessLogic.Main_RefreshControlPermissions(Nothing) 'enable UI Save button
      End If

      Return New CustomMethodSuccess()

    End Function

  End Class

End Namespace
