' Uploads a local file to blob storage and records it in the database as a file ref, returning a
' result that carries either the new ref ID or the error. The file is read for its checksum and
' size, the ref is saved first, and its returned ID becomes the blob name. If the blob upload
' fails critically, the saved ref is deleted so the database holds no ref without a blob.
' FileUploadHelperResult wraps every outcome by forwarding to the JobHelperResult base
' constructors.
Imports GALROREN.Common.DAL
Imports System.IO

Namespace Global.GALROREN.Common.Helpers
    Public Class FileUploadHelper

        ''' <summary>
        ''' Upload a file to blob storage and add a file ref to the database for it
        ''' </summary>
        ''' <param name="sourceFilePath">The path to the file</param>
        ''' <param name="fileSubTypeID">File subtype</param>
        ''' <param name="ClientID">Client files are associated with</param>
        ''' <param name="fileName">File Name</param>
        ''' <param name="fileExtension">File extension</param>
        ''' <param name="deleteSourceFile">Boolean deciding whether to delete the source file or not</param>
        ''' <param name="WebUID">
        ''' This normally does not need to be passed in, but in 
        ''' case it ever is, it will be stored against the FileUploadActivity
        ''' </param>
        Public Shared Function UploadFile(ByVal sourceFilePath As String,
                                          ByVal fileSubTypeID As Integer,
                                          ByVal ClientID As Integer?,
                                          Optional ByVal fileName As String = Nothing,
                                          Optional ByVal fileExtension As String = Nothing,
                                          Optional ByVal deleteSourceFile As Boolean = False,
                                          Optional ByVal WebUID As Integer? = Nothing) As FileUploadHelperResult

            ' The error prefix is built from the source path before any defaults are applied, so
            ' it names the file on disk even when a different fileName is passed.
            Dim genericErrorMessage As String = String.Format("{0} uploading file '{1}'", "An error occurred while", Path.GetFileName(sourceFilePath))

            ' Only Nothing triggers the defaults, so an empty string passed by the caller is kept
            ' as given. For "C:\in\report.pdf" this gives "report" and ".pdf", with the leading
            ' dot.
            If fileName Is Nothing Then
                fileName = Path.GetFileNameWithoutExtension(sourceFilePath)
            End If
            If fileExtension Is Nothing Then
                fileExtension = Path.GetExtension(sourceFilePath)
            End If

            ' The checksum and size in MB read here are what get stored on the file ref, so this
            ' must run before the save.
            Dim fileInfoHelperResult As FileInfoHelperResult = FileInfoHelper.GetFileInformation(sourceFilePath, False)
            If fileInfoHelperResult.IsCriticalError Then
                Return New FileUploadHelperResult(fileInfoHelperResult, genericErrorMessage)
            End If

            ' Save the file ref
            Dim procResult As DAL.Framework.ProcResult = APSV.DataLayer.FileRef.Save(fileInfoHelperResult.Checksum, fileExtension, fileName, Nothing, fileSubTypeID, WebUID, fileInfoHelperResult.FileSizeMB, ClientID)
            ' The ref is saved before the upload because its ID is needed as the blob name.
            If Not procResult.Success Then
                Return New FileUploadHelperResult(procResult, genericErrorMessage)
            End If
            Dim fileRefID As Integer? = procResult.ReturnValue

            ' Upload to blob storage
            Dim blobStorageHelper As New BlobStorageHelper(DAL.Constants.Enums.RemoteServer.BlobStorage, Nothing)
            Dim blobStorageHelperResult As Structures.JobHelperResult
            ' The subtype is stored as its enum member name; an ID with no matching member gives
            ' its number as text.
            Dim BlobMetaData As List(Of BlobStorageHelper.MetadataItem) = New List(Of BlobStorageHelper.MetadataItem) From {
                New BlobStorageHelper.MetadataItem("FileSubType", CType(fileSubTypeID, DAL.Constants.Enums.FileSubType).ToString())
            }

            ' The blob is named by the ref ID as a string, and deleteSourceFile is left to the
            ' blob helper to act on.
            blobStorageHelperResult = blobStorageHelper.UploadFile(fileRefID.ToString(), sourceFilePath, Nothing, BlobMetaData, deleteSourceFile, Nothing)
            If blobStorageHelperResult.IsCriticalError Then
                ' Removes the ref saved above so a failed upload leaves no ref pointing at a
                ' missing blob.
                APSV.DataLayer.FileRef.Delete(fileRefID)
                Return New FileUploadHelperResult(blobStorageHelperResult, genericErrorMessage)
            End If

            ' The returned name is the resolved fileName, so callers see the default taken from
            ' the path when none was passed.
            Return New FileUploadHelperResult(fileRefID, fileName)
        End Function

    End Class

    Public Class FileUploadHelperResult
        Inherits Structures.JobHelperResult

        Public Property FileRefID As Integer?
        Public Property FileName As String

        ''' <summary>
        ''' Success constructor: no critical error message, with the ref ID and name set after the
        ''' base is built.
        ''' </summary>
        Public Sub New(ByVal fileRefID As Integer?, ByVal fileName As String)
            MyBase.New(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)
            Me.FileRefID = fileRefID
            Me.FileName = fileName
        End Sub

        Public Sub New(Optional ByVal criticalErrorMessage As String = Nothing,
                       Optional ByVal information As String = Nothing,
                       Optional ByVal returnResult As Boolean = False,
                       Optional ByVal returnValue As Integer? = Nothing,
                       Optional ByVal customErrorPrefix As String = Nothing)
            MyBase.New(criticalErrorMessage, information, returnResult, returnValue, customErrorPrefix)
        End Sub

        ''' <summary>
        ''' Used when the ref save fails, so the base can turn the proc result into an error under
        ''' the given prefix.
        ''' </summary>
        Public Sub New(ByVal procResult As DAL.Framework.ProcResult,
                       Optional ByVal customErrorPrefix As String = Nothing,
                       Optional ByVal customValidationPrefix As String = Nothing,
                       Optional ByVal information As String = Nothing)
            MyBase.New(procResult, customErrorPrefix, customValidationPrefix, information)
        End Sub

        Public Sub New(ByVal ex As Exception,
                       ByVal customErrorPrefix As String,
                       Optional ByVal information As String = Nothing)
            MyBase.New(ex, customErrorPrefix, information)
        End Sub

        ''' <summary>
        ''' Used when file info or the blob upload fails, passing that helper's result on under the
        ''' given prefix.
        ''' </summary>
        Public Sub New(ByVal jobHelperResult As Structures.JobHelperResult,
                       Optional ByVal customErrorPrefix As String = Nothing,
                       Optional ByVal information As String = Nothing)
            MyBase.New(jobHelperResult, customErrorPrefix, information)
        End Sub

    End Class

End Namespace
