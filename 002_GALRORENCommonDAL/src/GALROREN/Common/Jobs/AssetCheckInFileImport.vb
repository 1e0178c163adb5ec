' Imports check-in photo folders from the conveyor SFTP server into blob storage, where each
' top-level folder is named by a check-in's unique identifier. Execute looks up the check-in for
' each folder. It deletes folders that have no match, no sales order line, or a check-in that is
' already complete. Otherwise it passes each file to CopySFTPFileToBlob, which downloads the file,
' uploads it, records it and then deletes the remote copy. A folder that is empty afterwards is
' marked complete and removed. The counters are shared with Finalise, which reports them and
' disconnects the SFTP session.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.SFTPHelper
Imports GALROREN.Common.Helpers.SFTPHelper.Models
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Jobs

  Public Class AssetCheckInFileImport
    Inherits BaseJob

    Private ReadOnly _sftpHelper As Helpers.SFTPHelper.SFTPHelper
    ''' <summary>
    ''' Counters filled by Execute and read by Finalise; a folder adds to exactly one of the success
    ''' or failure counts unless the loop exits or returns early.
    ''' </summary>
    Private _folderCount As Integer
    Private _importSuccessCount As Integer
    Private _importFailureCount As Integer
    Private _deleteFailureCount As Integer

    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
      ' AddInfo is passed as a callback, so the helper's progress messages land in this job's log.
      _sftpHelper = New Helpers.SFTPHelper.SFTPHelper(DAL.Constants.Enums.RemoteServer.ConveyorSFTP, False, AddressOf AddInfo)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim jobID? As Integer = DBScheduleJobDataRow.Field(Of Integer?)(DAL.Silos.DBScheduleJob.Fields.JOBID)
      Dim config As CacheItem = APSV.DataLayer.Config.Get
      If Not config.Success Then Return JobCriticalErrorResult(config)
      If Not config.IsSingleRow Then Return JobCriticalErrorResult(config, True)
      Dim result As SFTPHelperResult = _sftpHelper.ListFolderContents(String.Empty, True)
      If result.IsCriticalError Then Return JobCriticalErrorResult(result)
      _folderCount = result.Folder.Count
      For Each folder As SFTPFolderContent In result.Folder
        ' The blackout check runs before every folder, so a long import stops between folders;
        ' Exit For still lets the closing procedures run.
        Dim blackOut As CacheItem = APSV.DataLayer.DBScheduleJob_IsBlackOutTime.Get(jobID)
        If Not blackOut.Success Then Return JobCriticalErrorResult(blackOut)
        If Not blackOut.IsSingleRow Then Return JobCriticalErrorResult(blackOut, True)
        If blackOut.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBScheduleJob_IsBlackOutTime.Fields.ISBLACKOUTTIME) Then
          AddError("The job blackout time has been reached")
          Exit For
        End If
        Dim checkIn As CacheItem = APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.Get(folder.Name)
        If Not checkIn.Success Then Return JobCriticalErrorResult(checkIn)
        ' A missing or ambiguous check-in means the folder can never be imported, so it is deleted
        ' and counted as a failure.
        If Not checkIn.IsSingleRow Then
          AddInfo($"INFORMATION: No matching Conveyor API Call found for '{folder.Name}', deleting folder ...", True)
          Dim delResult As SFTPHelperResult = _sftpHelper.DeleteFolder(folder.Name, True)
          If delResult.IsCriticalError Then
            AddError(delResult.CriticalErrorMessage)
            _deleteFailureCount += 1
          End If
          _importFailureCount += 1
        Else
          Dim assetCheckInID As Integer = checkIn.Data.Rows(0).Field(Of Integer)(DAL.Silos.AssetCheckIn_ByUniqueIdentifier.Fields.ASSETCHECKINID)
          Dim consignmentClientID? As Integer = checkIn.Data.Rows(0).Field(Of Integer?)(DAL.Silos.AssetCheckIn_ByUniqueIdentifier.Fields.CONSIGNMENTCLIENTID)
          Dim salesOrderLineID? As Integer = checkIn.Data.Rows(0).Field(Of Integer?)(DAL.Silos.AssetCheckIn_ByUniqueIdentifier.Fields.SALESORDERLINEID)
          Dim isComplete As Boolean = checkIn.Data.Rows(0).Field(Of Boolean)(DAL.Silos.AssetCheckIn_ByUniqueIdentifier.Fields.ISCOMPLETE)
          ' A check-in with no sales order line was not successful, so its files are discarded.
          If Not salesOrderLineID.HasValue Then
            AddInfo($"INFORMATION: Check In was not successful for '{folder.Name}', deleting folder ...", True)
            Dim delResult As SFTPHelperResult = _sftpHelper.DeleteFolder(folder.Name, True)
            If delResult.IsCriticalError Then
              AddError(delResult.CriticalErrorMessage)
              _deleteFailureCount += 1
            End If
            _importFailureCount += 1
            Continue For
          End If
          If isComplete Then
            AddWarning($"Files in folder '{folder.Name}' have already been processed, deleting folder ...")
            Dim delResult As SFTPHelperResult = _sftpHelper.DeleteFolder(folder.Name, True)
            If delResult.IsCriticalError Then
              AddError(delResult.CriticalErrorMessage)
              _deleteFailureCount += 1
            End If
            _importFailureCount += 1
            Continue For
          End If
          Dim folderResult As SFTPHelperResult = _sftpHelper.ListFolderContents(folder.Name, False, True)
          If folderResult.IsCriticalError Then Return JobCriticalErrorResult(folderResult)
          ' An empty folder is neither deleted nor marked complete here, so it is seen again on
          ' the next run.
          If folderResult.Folder.Count = 0 Then
            AddWarning($"No files were found in folder '{folder.Name}'")
            _importFailureCount += 1
            Continue For
          End If
          Dim isError As Boolean = False
          AddInfo($"Folder '{folder.Name}': {folderResult.Folder.Count} file(s) found @{APSV.LocalDateTime:dd/MM/yyyy HH:mm:ss.fff}", False)
          ' Each file is copied independently, so one failure does not stop the rest; failed files
          ' stay on the server.
          For Each file As SFTPFolderContent In folderResult.Folder
            Dim copyResult As JobHelperResult = CopySFTPFileToBlob(folder.Name, file.Name, assetCheckInID, consignmentClientID)
            If copyResult.IsCriticalError Then
              AddError(copyResult.CriticalErrorMessage)
              isError = True
            End If
          Next
          ' A folder counts as imported only if every one of its files copied without error.
          If isError Then _importFailureCount += 1 Else _importSuccessCount += 1
          ' Each successful copy deletes its remote file, so relisting shows whether everything
          ' moved; only an empty folder is marked complete and removed.
          folderResult = _sftpHelper.ListFolderContents(folder.Name)
          If folderResult.IsCriticalError Then Return JobCriticalErrorResult(folderResult)
          If folderResult.Folder.Count = 0 Then
            Dim saveResult As ProcResult = APSV.DataLayer.AssetCheckIn_Complete.Execute(assetCheckInID)
            If Not saveResult.Success Then Return JobCriticalErrorResult(saveResult)
            Dim delResult As SFTPHelperResult = _sftpHelper.DeleteFolder(folder.Name)
            If delResult.IsCriticalError Then
              AddError(delResult.CriticalErrorMessage)
              _deleteFailureCount += 1
            End If
          Else
            AddError($"{"An error occurred while"} deleting folder '{folder.Name}': the folder is not empty")
            _deleteFailureCount += 1
          End If
        End If
      Next
      ' These run even after a blackout exit, so files imported before the stop are still
      ' processed and totals recalculated.
      Dim proc As ProcResult = APSV.DataLayer.SalesOrderLineFile_Import.Execute
      If Not proc.Success Then Return JobCriticalErrorResult(proc)
      proc = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute
      If Not proc.Success Then Return JobCriticalErrorResult(proc)
      Return JobCompletionResult
    End Function

    Friend Overrides Sub Finalise()
      AddSummary($"{_folderCount} folder(s) found")
      If _folderCount > 0 Then
        AddSummary($"{_importSuccessCount} folder(s) imported successfully")
        If _importFailureCount > 0 Then AddSummary($"{_importFailureCount} folder(s) failed to import")
        If _deleteFailureCount > 0 Then AddSummary($"{_deleteFailureCount} folder(s) failed to delete after successful import")
      End If
      ' Disconnect runs here after the summary rather than in Execute, because Execute can return
      ' early at several points.
      _sftpHelper.Disconnect()
    End Sub

    Private Function CopySFTPFileToBlob(uniqueIdentifier As String, fileName As String, assetCheckInID As Integer, consignmentClientID As Integer?) As JobHelperResult
      Dim sftpFile As String = uniqueIdentifier & "/" & fileName
      Dim tempFolder As String = IO.Path.GetFullPath(IO.Path.GetTempPath)
      ' A trailing separator keeps the prefix test below from accepting a sibling folder, for
      ' example "Temp2" when the temp folder is "Temp".
      If Not tempFolder.EndsWith(IO.Path.DirectorySeparatorChar) AndAlso Not tempFolder.EndsWith(IO.Path.AltDirectorySeparatorChar) Then tempFolder &= IO.Path.DirectorySeparatorChar
      Dim localFile As String = IO.Path.GetFullPath(IO.Path.Combine(tempFolder, fileName))
      ' GetFullPath resolves "..", and Combine returns a rooted fileName unchanged, so a name such
      ' as "../x.jpg" ends up outside the temp folder and is rejected. The length test rejects a
      ' name that resolves to the folder itself.
      If localFile.Length <= tempFolder.Length OrElse Not localFile.StartsWith(tempFolder, StringComparison.Ordinal) Then
        Return New JobHelperResult($"{"An error occurred while"} downloading the SFTP file '{sftpFile}': the file name is not valid")
      End If
      Dim sftpFileDownload As SFTPHelperResult = _sftpHelper.DownloadFile(sftpFile, localFile)
      If sftpFileDownload.IsCriticalError Then Return sftpFileDownload
      Dim fileUpload As FileUploadHelperResult = FileUploadHelper.UploadFile(localFile, DAL.Constants.Enums.FileSubType.CheckInPhoto, consignmentClientID,,, True)
      If fileUpload.IsCriticalError Then Return New JobHelperResult($"{"An error occurred while"} uploading the Blob file:{vbCrLf}{vbCrLf}* {fileUpload.CriticalErrorMessage}")
      Dim result As ProcResult = APSV.DataLayer.AssetCheckInFile.Save(Nothing, assetCheckInID, fileUpload.FileRefID)
      If Not result.Success Then Return New JobHelperResult(result.ExtendedErrorMessage)
      ' The remote file is deleted only after the upload and database record succeed, so any
      ' earlier failure leaves it in place and the folder non-empty.
      Dim sftpDelete As SFTPHelperResult = _sftpHelper.DeleteFile(sftpFile)
      If sftpDelete.IsCriticalError Then Return sftpDelete
      Return New JobHelperResult
    End Function

  End Class

End Namespace
