' Handles a file reference editor's setup and save steps through the configuration's shared
' Fields. PostInitialise requires a source path, then fills the extension, size and checksum from
' that file and refreshes state. Main_PostSave uploads the file to blob storage using the
' FileRefID and FileSubTypeID held in Fields.
Option Strict On
Option Explicit On
Option Infer On

Namespace FileRef.Editor
Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Private Variables"

    Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Custom Methods"

    ''' <summary>
    ''' When no path is set it returns an error result instead of throwing, but it does throw if the
    ''' file helper reports an error.
    ''' </summary>
    Friend Function PostInitialise() As Common.Structures.ICustomMethodResult

        With _cfg.Fields

            ' Source File Path
            If String.IsNullOrWhiteSpace(.SourceFilePath) Then
                Return New Common.Structures.CustomMethodError("'File Path' has not been specified")
            End If

            ' Remove illegal characters
            .FileNameTextBox.Value = .FileNameTextBox.Value?.ToString().Replace("/", " ").Replace("?", Nothing)

            ' File Info
            Dim fileHelper As New Common.Helpers.FileManagementHelper.FileHelper
            Dim fileInfo As Common.Helpers.FileManagementHelper.HelperFileInfo = fileHelper.GetFileInformation(.SourceFilePath, False)
            If Not fileHelper.ErrorInfo Is Nothing Then Throw New Exception(fileHelper.ErrorInfo)

            ' File Extension
            .FileExtensionTextBox.Value = IO.Path.GetExtension(.SourceFilePath)

            ' File Size
            .FileSizeMB = fileInfo.FileSizeMB
            ' Casting to Boolean? makes a zero size false, so no text is shown; a size of 1.5
            ' becomes "1.50 MB" with N2 formatting.
            .FileSizeTextTextBox.Value = If(CType(fileInfo.FileSizeMB, Boolean?), $"{fileInfo.FileSizeMB:N2} MB", Nothing)

            ' File Checksum
            .FileChecksum = fileInfo.Checksum

            ' Refresh state to disable fields
            _cfg.BusinessLogic.RefreshState()

            Return New Common.Structures.CustomMethodSuccess

        End With

    End Function

    ''' <summary>
    ''' Returns Cancel, not an error, when the tabs failed or no source path is held, so nothing is
    ''' uploaded in either case.
    ''' </summary>
    Friend Function Main_PostSave(sender As Object, e As EventArgs, ByRef isTabSuccess As Boolean) As Common.Structures.ICustomMethodResult

        With _cfg.Fields

            ' Handle Cancel or incomplete tabs
            If Not isTabSuccess Then Return New Common.Structures.CustomMethodCancel

            ' No change to screen data
            If .SourceFilePath Is Nothing Then Return New Common.Structures.CustomMethodCancel

            ' Upload file
            Dim storageHelper As New Common.Helpers.BlobStorageHelper(Common.DAL.Constants.Enums.RemoteServer.BlobStorage)
            Dim additionalMetaData As New List(Of Common.Helpers.BlobStorageHelper.MetadataItem)
            ' The sub type ID is cast to the FileSubType enum and its name is stored as metadata;
            ' a number with no defined member stays as digits.
            additionalMetaData.Add(New Common.Helpers.BlobStorageHelper.MetadataItem("FileSubType", CType(.FileSubTypeID.Value, Common.DAL.Constants.Enums.FileSubType).ToString))
            Dim blobStorageResult As Common.Structures.JobHelperResult = storageHelper.UploadFile(.FileRefID.ToString(), .SourceFilePath, Nothing, additionalMetaData, False, Nothing)
            ' Only a critical error fails this step, and any other upload result counts as
            ' success. On failure FileRefID is cleared, so it is not kept for a file that was not
            ' stored.
            If blobStorageResult.IsCriticalError Then
                .FileRefID = Nothing
                Return New Common.Structures.CustomMethodError("An error occurred while uploading the file, please try again.")
            End If

            Return New Common.Structures.CustomMethodSuccess()

        End With

    End Function

#End Region

End Class
End Namespace
