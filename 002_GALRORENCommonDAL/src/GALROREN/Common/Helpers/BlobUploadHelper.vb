' Registers a local file as a file reference record, then uploads it to blob storage under that
' record's ID. It returns a JobHelperResult that carries either an error message or the file name
' and new reference ID. The database row is written first so that its returned ID can name the
' blob. If the upload fails critically, the row is deleted again, so the call leaves no record
' pointing at a blob that was never stored.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Structures
Imports System.IO

Namespace Global.GALROREN.Common.Helpers

  Public Class BlobUploadHelper

    Public Shared Function UploadFile(sourceFilePath As String, fileSubTypeID As Integer, ClientID As Integer?, Optional fileName As String = Nothing, Optional fileExtension As String = Nothing, Optional deleteSourceFile As Boolean = False, Optional WebUID As Integer? = Nothing) As JobHelperResult
      ' A missing name or extension is taken from the source path: for "report.pdf" these are
      ' "report" and ".pdf", and the extension keeps its leading dot.
      If fileName Is Nothing Then
        fileName = Path.GetFileNameWithoutExtension(sourceFilePath)
      End If
      If fileExtension Is Nothing Then
        fileExtension = Path.GetExtension(sourceFilePath)
      End If

      Dim result As JobHelperResult
      Dim fileHelper As New FileManagementHelper.FileHelper()
      Dim fileInfo As FileManagementHelper.HelperFileInfo = fileHelper.GetFileInformation(sourceFilePath, False)
      ' A failure reading the file's details returns before any record is saved.
      If fileHelper.ErrorInfo IsNot Nothing Then
        result = New JobHelperResult(fileHelper.ErrorInfo, Nothing, False, Nothing, Nothing)
      Else
        Dim saveResult As ProcResult = APSV.DataLayer.FileRef.Save(fileInfo.Checksum, fileExtension, fileName, Nothing, fileSubTypeID, WebUID, fileInfo.FileSizeMB, ClientID)
        If Not saveResult.Success Then
          result = New JobHelperResult(saveResult.UserErrorMessage(Nothing, Nothing), Nothing, False, Nothing, Nothing)
        Else
          Dim fileRefID As Integer? = saveResult.ReturnValue
          Dim subType As Enums.FileSubType = CType(fileSubTypeID, Enums.FileSubType)
          Dim blobHelper As New BlobStorageHelper(5, Nothing)
          Dim metadata As New List(Of BlobStorageHelper.MetadataItem) From {New BlobStorageHelper.MetadataItem("FileSubType", subType.ToString())}
          ' Upload problems that are not flagged as critical fall through to the success result
          ' below.
          Dim uploadResult As JobHelperResult = blobHelper.UploadFile(fileRefID.ToString(), sourceFilePath, Nothing, metadata, deleteSourceFile, Nothing)
          If uploadResult.IsCriticalError Then
            APSV.DataLayer.FileRef.Delete(fileRefID)
            result = uploadResult
          Else
            result = New JobHelperResult(Nothing, fileName, False, fileRefID, Nothing)
          End If
        End If
      End If
      Return result
    End Function

  End Class

End Namespace
