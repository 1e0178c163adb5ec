' Saves the approval of a client invoice statement and stores any files attached to it. Main_Save
' first checks that an email file is attached exactly when the selected approval method is an
' email method. It then runs the approval procedure and, only if that succeeds, calls BlobSave.
' PostInitialise sets up drag-and-drop onto the file list box, and ClearUnboundList empties that
' list with events suppressed. For each file, BlobSave reads file information, saves a file
' reference record, uploads the file under that record's ID, and links it to the invoice; failures
' are gathered into one message.
Imports System.IO
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ClientInvoice_StatementApproved.Editor
    Public Class CustomMethods
        Inherits Base.CustomMethods

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Replaced on every InitialiseDragDrop call, with the old helper's handlers removed first.
        ''' </summary>
        Friend Property DragDropHelper As ListBoxDragDropHelper
        ''' <summary>
        ''' Cleared at the start of each BlobSave and filled with one message per failing step. The
        ''' list keeps its contents after the method returns.
        ''' </summary>
        Friend Property UpdateErrorList As List(Of String) = New List(Of String)

#Region " Constructor "

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Custom Methods "

        ''' <summary>
        ''' Order matters: validation runs before the procedure, and the procedure runs before any
        ''' upload. If the approval succeeds but an upload fails, the approval stays executed and
        ''' the caller receives BlobSave's cancel result.
        ''' </summary>
        Friend Function Main_Save() As ICustomMethodResult
            Dim fields = _cfg.Fields

            ' Only two cases pass the three checks: an email method with exactly one file, or a
            ' non-email method with no files. For example, an email method with 0 files fails
            ' here, and with 2 files it fails on the next line.
            If fields.ApprovalMethodIDComboBox.SelectedDataRow.Field(Of Boolean)(ApprovalMethod.Fields.ISEMAIL) AndAlso Not fields.FileListBox.Items.Any Then Return New CustomMethodValidation("Please upload the related Statement Approval Email")
            If fields.ApprovalMethodIDComboBox.SelectedDataRow.Field(Of Boolean)(ApprovalMethod.Fields.ISEMAIL) AndAlso fields.FileListBox.Items.Count > 1 Then Return New CustomMethodValidation("Only one email can be attached as the Statement Approval Email")
            If Not fields.ApprovalMethodIDComboBox.SelectedDataRow.Field(Of Boolean)(ApprovalMethod.Fields.ISEMAIL) AndAlso fields.FileListBox.Items.Any Then Return New CustomMethodValidation("A Statement Approval Email cannot be uploaded for this Approval Method")

            Dim procResult = DataLayer.ClientInvoice_StatementApproved.Execute(fields.ClientInvoiceID, fields.ApprovalMethodIDComboBox.SelectedValue, fields.ApprovalNotesTextBox.Value, fields.StatementApprovedByContactIDComboBox.SelectedValue)
            ' On procedure failure no files are uploaded and the procedure result is wrapped in a
            ' CustomMethodError.
            If Not procResult.Success Then Return New CustomMethodError(procResult)

            Dim blobSaveResult = BlobSave()
            If Not blobSaveResult.Success Then Return blobSaveResult

            Return New CustomMethodSuccess()
        End Function

        Friend Function PostInitialise() As ICustomMethodResult
            InitialiseDragDrop()
            Return New CustomMethodSuccess
        End Function

        ''' <summary>
        ''' The parameter list has event-handler shape. IsSuppressEvents is set around ClearUnbound
        ''' so that clearing the list does not trigger other handlers.
        ''' </summary>
        Friend Function ClearUnboundList(sender As Object, e As EventArgs) As ICustomMethodResult
            WFSV.IsSuppressEvents = True
            _cfg.Fields.FileListBox.ClearUnbound()
            WFSV.IsSuppressEvents = False
            Return New CustomMethodSuccess
        End Function

        Private Sub InitialiseDragDrop()
            Dim fields = _cfg.Fields

            ' Removing the old helper's handlers before creating a new one keeps repeated
            ' PostInitialise calls from stacking drag-drop handlers on the same list box.
            If DragDropHelper IsNot Nothing Then
                DragDropHelper.RemoveHandlers()
                DragDropHelper = Nothing
            End If

            DragDropHelper = New ListBoxDragDropHelper(fields.FileListBox)
            fields.FileListBox.AllowDrop = True
            fields.FileListBox.SelectionMode = SelectionMode.MultiExtended
            fields.FileListBox.ClearUnbound()
        End Sub

#End Region

#Region " Blob Helpers "

        ''' <summary> Checks each file in the File listBox to see if it exists or not and saves it </summary>
        Private Function BlobSave() As ICustomMethodResult

            UpdateErrorList.Clear()

            '------------ for each file in the File listbox
            Dim fields = _cfg.Fields
            ' Item2 of each list entry is used as the file's full path throughout the loop.
            For Each fileInformation In fields.FileListBox.Items.ToList()
                ' A new FileHelper per file means ErrorInfo from an earlier file cannot carry over
                ' to this one.
                Dim fileHelper As New FileManagementHelper.FileHelper
                Dim fileInfo = fileHelper.GetFileInformation(fileInformation.Item2)
                If fileHelper.ErrorInfo IsNot Nothing Then
                    UpdateErrorList.Add($"An error occurred while getting file info for '{IO.Path.GetFileName(fileInformation.Item2)}':{vbNewLine}* {fileHelper.ErrorInfo.ToString()}")
                    ' Continue For skips only this file, so the remaining files are still
                    ' processed.
                    Continue For
                End If

                '------------ capture a reference for the file that is to be uploaded
                Dim procResult = DataLayer.FileRef.Save(fileInfo.Checksum, IO.Path.GetExtension(fileInformation.Item2), IO.Path.GetFileNameWithoutExtension(fileInformation.Item2), Nothing, fields.FileSubTypeID, Nothing, fileInfo.FileSizeMB, fields.ClientID)
                If Not procResult.Success Then
                    MainForm.LogScreenProcResultError(procResult)
                    UpdateErrorList.Add($"An error occurred while saving the File Ref record for '{IO.Path.GetFileName(fileInformation.Item2)}':{vbNewLine}{procResult.ErrorMessage}")
                    Continue For
                End If
                Dim fileRefID = procResult.ReturnValue

                '------------ upload the file to blob storage and save the file to the server
                Dim fileSubType = CType(fields.FileSubTypeID.Value, GALROREN.Common.DAL.Constants.Enums.FileSubType)
                ' Only IsCriticalError counts as an upload failure.
                If New BlobStorageHelper(containerName:=Config.AzureContainer.InvoicingDocuments).UploadFile(fileRefID.ToString(), fileInformation.Item2, , New List(Of BlobStorageHelper.MetadataItem) From {New BlobStorageHelper.MetadataItem("FileSubType", fileSubType.ToString)}).IsCriticalError Then
                    UpdateErrorList.Add($"An error occurred while uploading '{IO.Path.GetFileName(fileInformation.Item2)}', please try again.")
                    Continue For
                End If
                ' If this link fails, the file reference saved above and the uploaded blob are not
                ' removed here.
                procResult = DataLayer.ClientInvoiceFile.Save(Nothing, fields.ClientInvoiceID, fileRefID, fields.IsClientVisible.Value, fields.IsInvoice.Value, fields.IsStatement.Value)
                If Not procResult.Success Then
                    ' Only non-validation failures are logged, but every failure is added to the
                    ' error list.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    UpdateErrorList.Add($"An error occurred while saving '{IO.Path.GetFileName(fileInformation.Item2)}':{vbNewLine}{procResult.ErrorMessage}")
                End If
            Next

            ' Files that succeeded stay saved. Any error shows a single message listing all
            ' errors, separated by blank lines, and returns CustomMethodCancel.
            If UpdateErrorList.Count > 0 Then
                MessageBoxHelper.ShowOK($"Error(s) occurred while uploading the file(s):{vbNewLine & vbNewLine}{String.Join(vbNewLine & vbNewLine, UpdateErrorList.ToArray)}", False)
                Return New CustomMethodCancel
            End If
            Return New CustomMethodSuccess
        End Function

#End Region

    End Class
End Namespace
