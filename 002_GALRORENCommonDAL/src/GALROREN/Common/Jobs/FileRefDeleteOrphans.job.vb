' Deletes the orphan file records returned by the data layer, together with their blobs. The blob
' helper is initialised before any record is touched, so a storage failure aborts the job before
' anything is deleted. For each row the database record is deleted first, and the blob only after
' that succeeds. Either failure adds an error and skips to the next row, so the job ends completed
' with errors rather than aborted.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models

Namespace Global.GALROREN.Common.Jobs
Public Class FileRef_DeleteOrphans
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub


    Public Overrides Function Execute() As JobExecutionResult

        ' Get the list
        Dim cacheItem = APSV.DataLayer.FileRef_OrphanList.Get()
        If (Not cacheItem.Success) Then Return JobCriticalErrorResult(cacheItem)

        Dim blobHelper = New BlobStorageHelper(DAL.Constants.Enums.RemoteServer.BlobStorage, Nothing)
        Dim blobStorageInitResponse = blobHelper.Initialise(AddressOf AddInfo)
        If (blobStorageInitResponse.IsCriticalError) Then Return JobCriticalErrorResult(blobStorageInitResponse)

        For Each dr As DataRow In cacheItem.Data.Rows

            Dim fileRefId = dr.Field(Of Integer?)(Silos.FileRef_OrphanList.Fields.FileRefID)
            Dim fileName = dr.Field(Of String)(Silos.FileRef_OrphanList.Fields.FileName)
            Dim FileExtension = dr.Field(Of String)(Silos.FileRef_OrphanList.Fields.FileExtension)
            Dim fileSubTypeAdminName = dr.Field(Of String)(Silos.FileRef_OrphanList.Fields.FileSubTypeAdminName)
            Dim recordDescription = $"{fileSubTypeAdminName} - {fileName}{FileExtension} - FileRefID: {fileRefId}"

            Dim fileRefDeleteResponse = APSV.DataLayer.FileRef.Delete(fileRefId)
            If fileRefDeleteResponse.Success Then
                AddInfo($"Deleted record: {recordDescription}")
            Else
                AddError($"Failed to delete record: {recordDescription}: {fileRefDeleteResponse.ExtendedErrorMessage}")
                Continue For
            End If

            ' Blobs are named by FileRefID, so the ID string is the blob name.
            Dim fileDeleteResponse = blobHelper.DeleteFile(fileRefId.ToString())
            If (Not fileDeleteResponse.IsCriticalError) Then
                AddInfo($"Deleted File: {recordDescription}")
            Else
                AddError($"Failed to delete File: {recordDescription}: {fileDeleteResponse.CriticalErrorMessage}")
                Continue For
            End If

            ' Adds a blank separator after each row whose record and blob were both deleted.
            AddInfo("")

        Next

        Return JobCompletionResult

    End Function

End Class
End Namespace
