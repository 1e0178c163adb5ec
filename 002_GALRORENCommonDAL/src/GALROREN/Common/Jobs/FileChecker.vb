' Compares the files on the blob storage server with the file names recorded in the database and
' reports mismatches in both directions. It reads the server's settings, then the stored file
' names and the highest FileRefID, then the blob names. A blob with no record is an orphan unless
' its numeric name is above the highest FileRefID. Remaining orphans are deleted when IsAutoDelete
' is on and only listed when it is off. Records whose blob is missing are looked up and listed. A
' failed delete adds an error and the loop carries on, so the job can complete with errors.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Jobs.Models

#Region "File Checker"
Namespace Global.GALROREN.Common.Jobs
Public Class FileChecker
    Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub
    Public Overrides Function Execute() As JobExecutionResult
        Dim remoteServerid = RemoteServer.BlobStorage
        Dim rsidCacheItem = _toAppDbService.RemoteServer.Get(remoteServerid)
        If (Not rsidCacheItem.Success) Then Return JobCriticalErrorResult(rsidCacheItem)
        ' Any row count other than exactly one aborts the job, because the settings below are read
        ' from the first row.
        If (Not rsidCacheItem.IsSingleRow) Then Return JobCriticalErrorResult("The Remote Server record could not be found")
        Dim isAutoDelete As Boolean = rsidCacheItem.Data.Rows(0).Field(Of Boolean)(Silos.RemoteServer.Fields.IsAutoDelete)
        Dim serverName As String = rsidCacheItem.Data.Rows(0).Field(Of String)(Silos.RemoteServer.Fields.ServerName)

        Dim frcCacheItem = _toAppDbService.FileRef_FileStorageList.Get()
        If (Not frcCacheItem.Success) Then Return JobCriticalErrorResult(frcCacheItem)
        Dim fileStrorageNameList = frcCacheItem.Data.DistinctValues(Of String)(Silos.FileRef_FileStorageList.Fields.FileStorageName)
        ' If this has no value, the skip test below never removes an orphan.
        Dim maxFileRefId = frcCacheItem.Data.Max(Of Integer?)(Silos.FileRef_FileStorageList.Fields.FileRefID)

        Dim blobHelper = New BlobStorageHelper(remoteServerid)
        Dim blobListResult = blobHelper.GetBlobList()
        If (blobListResult.Item1.IsCriticalError) Then Return JobCriticalErrorResult(blobListResult.Item1)
        Dim blobStorageFileList = blobListResult.Item2

        ' Except is a set difference, so it yields the distinct blob names that have no matching
        ' storage name.
        Dim orphanBlobStorageFileList = blobStorageFileList.Except(fileStrorageNameList).ToList()

        AddInfo($"{fileStrorageNameList.Count} File Ref record(s) found in the database", False)
        AddInfo($"{blobStorageFileList.Count} File(s) found on the Storage Server: '{serverName}'", False)

        ' Orphans are removed from this separate copy, so the loop below can keep enumerating the
        ' original list.
        Dim orphanBlobStorageFileListProcessed = orphanBlobStorageFileList.ToList().ToArray().ToList()
        For Each file In orphanBlobStorageFileList
            Dim fileRefId As Integer
            If (Integer.TryParse(file, fileRefId)) Then
                ' For example, with a highest FileRefID of 500, a blob named '512' is dropped
                ' because its record is not yet created. A blob named '480', or one with a
                ' non-numeric name, stays an orphan.
                If (maxFileRefId.HasValue AndAlso fileRefId > maxFileRefId.GetValueOrDefault()) Then
                    ' The item will not have had it's FileRef record created yet
                    orphanBlobStorageFileListProcessed.Remove(file)
                End If
            End If
        Next
        If (orphanBlobStorageFileListProcessed.Count > 0) Then
            AddWarning($"{orphanBlobStorageFileListProcessed.Count} orphaned File(s) with missing File Ref record found")
            AddInfo($"IsAutoDelete = {If(isAutoDelete, "On", "Off")}")
        End If

        For Each file In orphanBlobStorageFileListProcessed
            If (isAutoDelete) Then
                Dim result = blobHelper.DeleteFile(file)
                If (Not result.IsCriticalError) Then
                    AddInfo($"Deleted orphaned File '{file}'", False)
                Else
                    AddError($"Failed to delete File '{file}': {result.CriticalErrorMessage}")
                End If
            Else
                AddInfo($"Identified orphaned File '{file}'", False)
            End If
        Next

        ' Reverse difference: storage names in the database with no matching blob on the server.
        Dim missingDatabaseFileList = fileStrorageNameList.Except(blobStorageFileList).ToList()
        If (missingDatabaseFileList.Count > 0) Then AddWarning($"{missingDatabaseFileList.Count} File Ref record(s) with missing File found")
        For Each fileRefIdString In missingDatabaseFileList
            ' CInt parses each name, so a non-numeric storage name throws here, and TryExecute
            ' then turns that into a critical error.
            Dim cacheItem As CacheItem = APSV.DataLayer.FileRef.Get(CInt(fileRefIdString))
            ' Unlike the delete failures above, a failed lookup aborts the whole job.
            If (Not cacheItem.Success) Then Return JobCriticalErrorResult(cacheItem)
            Dim fileRefId = cacheItem.Data.Rows(0).Field(Of Integer?)(Silos.FileRef.Fields.FileRefID)
            Dim fileName = cacheItem.Data.Rows(0).Field(Of String)(Silos.FileRef.Fields.FileName)
            Dim FileExtension = cacheItem.Data.Rows(0).Field(Of String)(Silos.FileRef.Fields.FileExtension)
            Dim fileSubTypeAdminName = cacheItem.Data.Rows(0).Field(Of String)(Silos.FileRef.Fields.FileSubTypeAdminName)
            AddInfo($"Missing File: {fileSubTypeAdminName} - {fileName}{FileExtension} - FileRefID: {fileRefId}", False)
        Next

        Return JobCompletionResult
    End Function

End Class
End Namespace
#End Region
