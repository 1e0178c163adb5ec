' Runs maintenance jobs against a target database reached through an AppDBService: a timestamped
' .bak backup that is then gzipped with the .bak removed, age-based pruning of backup files in a
' folder, and changing an Azure SQL service objective with optional polling until it applies. The
' instance methods read the target service, the database name and the backup folder that a
' constructor stores, so those values must be supplied before calling them. The public jobs report
' progress through the caller's AddInfo callback, and most failures end the method early with a
' JobHelperResult carrying the message instead of an exception. The shared file helpers and
' GetCurrentAzureLevel are building blocks the public jobs call.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports System.IO
Imports System.IO.Compression

Namespace Global.GALROREN.Common.Helpers
Public Class JobHelper

#Region "Properties"
    Protected _fromAppDBCredentials As AppDBCredentials
    Protected _toAppDBCredentials As AppDBCredentials
    ''' <summary>
    ''' Target database service: BAKBackup runs its backup procedure through it, and SetAzureLevel
    ''' reads its config and connection database name and runs SQL through it.
    ''' </summary>
    Protected _toAppDbService As AppDBService
    ''' <summary>
    ''' Folder for new .bak files; BAKBackup returns a critical result when this is Nothing.
    ''' </summary>
    Protected _backupFileFolder As String
    ''' <summary>
    ''' Target database name used as the backup file name prefix; when Nothing the prefix is empty,
    ''' because String.Format writes null arguments as empty text.
    ''' </summary>
    Protected _toDatabaseName As String
    Protected _fromDatabaseName As String
    Protected _fromServerShortName As String
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Takes the database names from the credentials, so without toAppDBCredentials _toDatabaseName
    ''' stays Nothing. The optional credentials come in to-then-from order here, the reverse of the
    ''' DataRow constructor.
    ''' </summary>
    Public Sub New(toAppDbService As AppDBService, Optional toAppDBCredentials As AppDBCredentials = Nothing, Optional fromAppDBCredentials As AppDBCredentials = Nothing, Optional backupFileFolder As String = Nothing)
        _toAppDbService = toAppDbService
        _toAppDBCredentials = toAppDBCredentials
        _fromAppDBCredentials = fromAppDBCredentials
        _backupFileFolder = backupFileFolder
        If toAppDBCredentials IsNot Nothing Then _toDatabaseName = toAppDBCredentials.Database
        If fromAppDBCredentials IsNot Nothing Then
            _fromDatabaseName = fromAppDBCredentials.Database
            _fromServerShortName = fromAppDBCredentials.ServerShortName
        End If
    End Sub

    ''' <summary>
    ''' Takes the folder and all names from the schedule job row, and the credentials passed in do
    ''' not override them; Field(Of String) returns Nothing for a DBNull column.
    ''' </summary>
    Public Sub New(dbScheduleJobRow As DataRow, toAppDbService As AppDBService, Optional fromAppDBCredentials As AppDBCredentials = Nothing, Optional toAppDBCredentials As AppDBCredentials = Nothing)
        _fromAppDBCredentials = fromAppDBCredentials
        _toAppDBCredentials = toAppDBCredentials
        _toAppDbService = toAppDbService
        _backupFileFolder = dbScheduleJobRow.Field(Of String)(DBScheduleJob.Fields.BACKUPFILEFOLDER)
        _toDatabaseName = dbScheduleJobRow.Field(Of String)(DBScheduleJob.Fields.TODATABASENAME)
        _fromDatabaseName = dbScheduleJobRow.Field(Of String)(DBScheduleJob.Fields.FROMDATABASENAME)
        _fromServerShortName = dbScheduleJobRow.Field(Of String)(DBScheduleJob.Fields.FROMSERVERSHORTNAME)
    End Sub

#End Region

#Region "Methods"
    ' Backups

    Public Function BAKBackup(AddInfo As Action(Of String, Boolean), Optional isDeployment As Boolean = False) As JobHelperResult

        ' Create Critical Error Prefix
        Dim criticalErrorPrefix As String = "An error occurred while performing backup"

        ' Backup flow: check the folder, read the database's local time for the file name, create
        ' the folder, run the backup, then gzip the .bak and delete it. With isDeployment the
        ' folder creation, compression and deletion are skipped, and the plain .bak stays.
        With Me

            ' Check Backup file paths and AppDBService

            If ._backupFileFolder Is Nothing Then

                Return New JobHelperResult($"{criticalErrorPrefix}: Backup File Folder has not been set")

            End If

            ' Get Local DateTime used for file name

            Dim dtCacheItem As CacheItem = APSV.DataLayer.LocalDateTime.Get()

            If Not dtCacheItem.Success Then Return New JobHelperResult(dtCacheItem.ExtendedErrorMessage)

            If Not dtCacheItem.IsSingleRow Then Return New JobHelperResult(dtCacheItem.SingleRowDataErrorMessage)

            Dim backupFolder As String = ._backupFileFolder

            ' The stamp uses the database's local time, not the machine clock, to the minute; a
            ' time of 14:05 gives a stamp ending in _1405, so two runs in the same minute build
            ' the same file name.
            Dim fileDate As String = dtCacheItem.Data.Rows(0).Field(Of DateTime)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME).ToString("yyyy_MM_dd_HHmm")

            ' A database named Sales gives Sales_<yyyy_MM_dd>_1405.bak inside the backup folder.
            Dim backupFile As String = Path.Combine(backupFolder, String.Format("{0}_{1}.bak", ._toDatabaseName, fileDate))

            AddInfo.Invoke($"Setting Backup location: {backupFile} @{APSV.LocalDateTime}", False)

            If Not isDeployment Then

                ' Create directory

                Dim createDirectoryReply As JobHelperResult = JobHelper.CreateDirectory(backupFolder)

                ' A failed directory creation stops the job before any backup is attempted.
                If createDirectoryReply.IsCriticalError Then Return createDirectoryReply

            End If

            ' Backup Database

            AddInfo.Invoke($"Backing up Database ... @{APSV.LocalDateTime}", False)

            Dim procResult_BACKUP As ProcResult = ._toAppDbService.DatabaseBackup.Execute(backupFile)

            ' A failed backup ends the method, so nothing is compressed or deleted.
            If Not procResult_BACKUP.Success Then Return New JobHelperResult(procResult_BACKUP.ExtendedErrorMessage)

            If Not isDeployment Then

                ' Compress backup
                AddInfo.Invoke($"Creating compressed file ... @{APSV.LocalDateTime}", False)

                ' Compression and deletion failures are only reported through AddInfo, and the
                ' method still returns success. Deletion runs only when compression succeeds.
                Dim compressReply As JobHelperResult = JobHelper.CompressFile(New FileInfo(backupFile))
                If compressReply.IsCriticalError Then
                    AddInfo.Invoke(compressReply.CriticalErrorMessage, False)
                Else
                    ' The .gz name is built from this path with spaces in the file name turned to
                    ' underscores, so the file kept can differ in name from the .bak deleted here.
                    Dim deleteReply As JobHelperResult = JobHelper.DeleteFile(backupFile)
                    If deleteReply.IsCriticalError Then AddInfo.Invoke(deleteReply.CriticalErrorMessage, False)
                End If

            End If

            ' Exit
            Return New JobHelperResult()

        End With

    End Function

    ''' <summary>
    ''' Prunes backup files in one folder by age tiers. A file is kept if its creation or last-write
    ''' age in whole days is within the hourly tier. Otherwise it is kept within the daily tier if
    ''' it is the earliest created that calendar day, or within the monthly tier if it is the
    ''' earliest created that month. Anything else is deleted. Example with hourly 1, daily 7,
    ''' monthly 90: for two files from three days ago at 02:00 and 14:00, the 02:00 one is kept as
    ''' daily, and the 14:00 one is deleted because an earlier file exists that month.
    ''' </summary>
    Public Shared Function ManageBackups(AddInfo As Action(Of String, Boolean), backupFileFolder As String, dailyBackupRetentionDays As Integer, monthlyBackupRetentionDays As Integer, Optional hourlyBackupRetentionDays As Integer? = Nothing) As JobHelperResult

        ' Create Critical Error Prefix
        Dim criticalErrorPrefix As String = "An error occurred while managing backups"

        Try

            If Not Directory.Exists(backupFileFolder) Then

                ' A missing folder is reported as a critical result rather than thrown.
                Return New JobHelperResult($"Backup File Folder '{backupFileFolder}' does not exist")

            End If

            ' Snapshot of candidates. The earliest-of-day and earliest-of-month tests below scan
            ' this full list, including files deleted earlier in the loop.
            Dim backups As New List(Of (path As String, creationTime As DateTime, writeTime As DateTime))

            ' GetFiles without a search option lists only the folder's top level, so subfolders
            ' are not pruned.
            For Each filePath In Directory.GetFiles(backupFileFolder)

                ' Upper-casing makes the extension test case-insensitive, so .bak, .Zip and the
                ' .gz files written by CompressFile all count.
                If Path.GetExtension(filePath).ToUpper = ".BACPAC" _
                OrElse Path.GetExtension(filePath).ToUpper = ".BAK" _
                OrElse Path.GetExtension(filePath).ToUpper = ".ZIP" _
                OrElse Path.GetExtension(filePath).ToUpper = ".GZ" Then

                    Dim fInfo As FileInfo = New FileInfo(filePath)
                    backups.Add((filePath, fInfo.CreationTime, fInfo.LastWriteTime))

                End If
            Next

            For Each bak In backups

                ' TimeSpan.Days truncates, so a file 7 days 23 hours old counts as 7 days and
                ' still falls inside a 7-day tier.
                Dim bakCreationDaysAgo As Integer = (Date.Now - bak.creationTime).Days
                Dim bakWriteDaysAgo As Integer = (Date.Now - bak.writeTime).Days

                ' When hourlyBackupRetentionDays is Nothing, the lifted comparisons yield Nothing,
                ' which If treats as False, so this tier is skipped entirely.
                If bakCreationDaysAgo <= hourlyBackupRetentionDays _
                  OrElse bakWriteDaysAgo <= hourlyBackupRetentionDays Then
                    ' Leave hourly backups untouched
                ElseIf (bakCreationDaysAgo <= dailyBackupRetentionDays OrElse bakWriteDaysAgo <= dailyBackupRetentionDays) AndAlso Not backups.Any(Function(x) x.creationTime.Year = bak.creationTime.Year AndAlso x.creationTime.Month = bak.creationTime.Month AndAlso x.creationTime.Day = bak.creationTime.Day AndAlso x.creationTime.TimeOfDay < bak.creationTime.TimeOfDay) Then
                    ' Leave daily backups untouched, keeping only the earliest backup of each day
                ElseIf (bakCreationDaysAgo <= monthlyBackupRetentionDays OrElse bakWriteDaysAgo <= monthlyBackupRetentionDays) AndAlso Not backups.Any(Function(x) x.creationTime.Year = bak.creationTime.Year AndAlso x.creationTime.Month = bak.creationTime.Month AndAlso (x.creationTime.Day < bak.creationTime.Day OrElse x.creationTime.Day = bak.creationTime.Day AndAlso x.creationTime.TimeOfDay < bak.creationTime.TimeOfDay)) Then
                    ' Leave monthly backups untouched, keeping only the earliest backup of each month
                Else
                    ' Delete all other backups that have aged past the retention threshold
                    File.SetAttributes(bak.path, FileAttributes.Normal)
                    ' Attributes were reset to Normal just before this, clearing read-only so
                    ' File.Delete can remove the file.
                    AddInfo.Invoke($"Deleting Backup File {Path.GetFileName(bak.path)} ...", False)
                    File.Delete(bak.path)
                End If

            Next

        Catch ex As Exception
            ' The first exception ends the whole pass; files already deleted stay deleted, and the
            ' rest are left unchecked.
            Return New JobHelperResult($"{criticalErrorPrefix}:{vbCrLf}{vbCrLf}{ex.Message}")
        End Try

        ' Exit
        Return New JobHelperResult()

    End Function

    ' Azure Level Elevation

    Public Function SetAzureLevel(targetAzureLevelName As String, AddInfo As Action(Of String, Boolean), Optional isElevate As Boolean = False, Optional isNotWaitForComplete As Boolean = False) As JobHelperResult

        ' Create Critical Error Prefix
        Dim criticalErrorPrefix As String = "An error occurred while setting Azure Level"

        ' Compares the live service objective with the target. If they differ, it issues ALTER
        ' DATABASE, records the change time through the config procedure and re-reads config so
        ' the message can show that time. Then, unless isNotWaitForComplete is set, it polls every
        ' 30 seconds until the live level matches or 600 seconds have passed.
        With Me

            ' Get App DB
            Dim toAppDbName As String = ._toAppDbService.DBConnection.AppDbCredentials.Database

            ' Check current Azure level

            Dim currentAzureLevel As JobHelperResult = GetCurrentAzureLevel()

            If currentAzureLevel.IsCriticalError Then Return currentAzureLevel

            ' Test if the Azure Level has already been set

            Dim azureLevelElevated As String = currentAzureLevel.Information

            Dim dtCacheItem As CacheItem = ._toAppDbService.Config.Get()

            If Not dtCacheItem.Success Then Return New JobHelperResult(dtCacheItem)

            If Not dtCacheItem.IsSingleRow Then Return New JobHelperResult(dtCacheItem)

            Dim levelElevatedDateTime As DateTime? = dtCacheItem.Data.Rows(0).Field(Of Nullable(Of DateTime))(Config.Fields.AZURELEVELELEVATEDDATETIME)

            ' Already at the target: nothing is altered and the timestamp is not touched. These
            ' are the only AddInfo calls in this method that pass True.
            If azureLevelElevated = targetAzureLevelName Then
                If isElevate Then
                    AddInfo($"{toAppDbName} Azure Level has already been elevated to {targetAzureLevelName} @ {levelElevatedDateTime:ddd dd MMM yyyy HH:mm}", True)
                Else
                    AddInfo($"{toAppDbName} Azure Level has already been restored to {targetAzureLevelName}", True)
                End If
                Return New JobHelperResult()
            End If

            ' Action the elevation

            AddInfo($"Setting Azure Level for {toAppDbName} to {targetAzureLevelName} ...", False)

            ' Bracket quoting with ] doubled, and doubling of single quotes, keep both names
            ' inside the SQL text; for example a]b becomes [a]]b], and Nothing becomes [].
            Dim quotedDbName As String = $"[{If(toAppDbName, "").Replace("]", "]]")}]"
            Dim quotedLevelName As String = If(targetAzureLevelName, "").Replace("'", "''")

            Dim commandResult As ProcResult = ._toAppDbService.ExecuteSqlCommand($"ALTER DATABASE {quotedDbName} MODIFY(SERVICE_OBJECTIVE='{quotedLevelName}')")

            If Not commandResult.Success Then Return New JobHelperResult($"{criticalErrorPrefix}: {commandResult.ExtendedErrorMessage}")

            ' Set Elevated DateTime

            commandResult = ._toAppDbService.Config_AzureLevelElevatedDateTime.Execute(isElevate)

            ' The ALTER has already been issued when this fails, so the level change can still
            ' proceed while the result reports an error.
            If Not commandResult.Success Then Return New JobHelperResult(commandResult)

            ' Wait for verification

            dtCacheItem = ._toAppDbService.Config.Get()

            If Not dtCacheItem.Success Then Return New JobHelperResult(dtCacheItem)

            If Not dtCacheItem.IsSingleRow Then Return New JobHelperResult(dtCacheItem)

            ' Re-read so the status message shows the timestamp just written by the config
            ' procedure.
            levelElevatedDateTime = dtCacheItem.Data.Rows(0).Field(Of Nullable(Of DateTime))(Config.Fields.AZURELEVELELEVATEDDATETIME)

            Dim waitAmountSeconds As Integer = 30
            Dim totalMaxSeconds As Integer = 600
            Dim totalWaitSoFarSeconds As Integer = 0
            Dim isExit As Boolean = False

            ' Advise status

            If isElevate Then
                AddInfo($"{toAppDbName} Azure Level is now requested to be elevated to {targetAzureLevelName} @ {levelElevatedDateTime:ddd dd MMM yyyy HH:mm}", False)
            Else
                AddInfo($"{toAppDbName} Azure Level is now requested to be restored to {targetAzureLevelName}", False)
            End If

            ' With isNotWaitForComplete the job returns once the change is requested, and the new
            ' level is not verified.
            If isNotWaitForComplete Then Return New JobHelperResult()

            ' Checks run at 0, 30, and so on up to 570 seconds. After the twentieth 30-second
            ' sleep the total reaches 600, and the next pass returns the timeout result, shown as
            ' 10 minutes, without checking again.
            Do While Not isExit

                ' Guard against a endless loop

                If totalWaitSoFarSeconds >= totalMaxSeconds Then
                    Return New JobHelperResult($"The Azure Level change could not be verified within {totalMaxSeconds / 60} minutes")
                End If

                ' Recheck the Azure Level

                currentAzureLevel = GetCurrentAzureLevel()

                If currentAzureLevel.IsCriticalError Then Return currentAzureLevel

                ' Compare

                If targetAzureLevelName = currentAzureLevel.Information Then
                    AddInfo($"Azure Level is now verified as {If(isElevate, "elevated", "restored")} to {targetAzureLevelName}", False)
                    isExit = True
                Else
                    AddInfo($"Waiting {waitAmountSeconds} seconds for Azure Level {targetAzureLevelName} to apply ...", False)
                    ' Thread.Sleep blocks the calling thread for the whole wait.
                    Threading.Thread.Sleep(waitAmountSeconds * 1000)
                    totalWaitSoFarSeconds += waitAmountSeconds
                End If

            Loop

            ' Exit
            Return New JobHelperResult()

        End With

    End Function

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Writes the path with spaces turned to underscores, plus .gz, and leaves the source in place.
    ''' The replacement covers the file name only, not the folders. Hidden files and names ending in
    ''' lower-case .gz are skipped without error, but the file is still opened for reading first. An
    ''' existing .gz of that name is overwritten.
    ''' </summary>
    Friend Shared Function CompressFile(fi As FileInfo) As JobHelperResult

        Try

            Dim curFile As String = fi.FullName
            ' For example, Backups\My DB.bak is written as Backups\My_DB.bak.gz.
            Dim newFile As String = Path.Combine(Path.GetDirectoryName(curFile), Path.GetFileName(curFile).Replace(" ", "_"))

            Using originalFileStream As FileStream = fi.OpenRead()

                If (File.GetAttributes(fi.FullName) And FileAttributes.Hidden) <> FileAttributes.Hidden And fi.Extension <> ".gz" Then

                    Using compressedFileStream As FileStream = File.Create(newFile & ".gz")
                        Using compressionStream As GZipStream = New GZipStream(compressedFileStream, CompressionMode.Compress)
                            ' CopyTo streams the source from its current position, here the start.
                            ' Disposing the GZipStream at the end of its Using writes the
                            ' remaining compressed data and the gzip trailer into the file.
                            originalFileStream.CopyTo(compressionStream)
                        End Using
                    End Using

                End If

            End Using

        Catch ex As Exception
            ' Any I/O failure, including a missing source file at OpenRead, becomes a critical
            ' result naming the file.
            Return New JobHelperResult($"An error occurred while compressing file '{fi.FullName}':{vbCrLf}{vbCrLf}{ex.Message}")
        End Try

        ' Exit
        Return New JobHelperResult()

    End Function

    Friend Shared Function CreateDirectory(directory As String) As JobHelperResult

        ' Create Directory
        Try

            ' Directory.CreateDirectory also creates missing parent folders; the Exists check just
            ' skips the call when the folder is present.
            If Not IO.Directory.Exists(directory) Then IO.Directory.CreateDirectory(directory)

        Catch ex As Exception
            Return New JobHelperResult($"An error occurred while creating directory '{directory}':{vbCrLf}{vbCrLf}{ex.Message}")
        End Try

        ' Exit
        Return New JobHelperResult()

    End Function

    Friend Shared Function DeleteFile(filePath As String) As JobHelperResult

        ' Delete file
        Try

            ' File.Delete does not throw for an absent file, so a missing file still returns
            ' success, while a missing folder or a locked file becomes a critical result.
            File.Delete(filePath)

        Catch ex As Exception
            Return New JobHelperResult($"An error occurred while deleting file '{filePath}':{vbCrLf}{vbCrLf}{ex.Message}")
        End Try

        ' Exit
        Return New JobHelperResult()

    End Function

    ' Azure
    Friend Function GetCurrentAzureLevel() As JobHelperResult

        ' Create Critical Error Prefix
        Dim criticalErrorPrefix As String = "An error occurred while getting the current Azure Level:"

        ' Check

        Dim levelCacheItem As CacheItem = Me._toAppDbService.ExecuteSqlSelect("SELECT service_objective AS LevelName FROM sys.database_service_objectives;")

        If Not levelCacheItem.Success Then Return New JobHelperResult($"{criticalErrorPrefix}{vbCrLf}{vbCrLf}{levelCacheItem.ExtendedErrorMessage}")

        ' The query reads the current database's service objective, and any row count other than
        ' one is treated as an error.
        If Not levelCacheItem.IsSingleRow Then Return New JobHelperResult($"{criticalErrorPrefix}{vbCrLf}{vbCrLf}{levelCacheItem.SingleRowDataErrorMessage}")

        ' A successful result carries the level name in Information, which SetAzureLevel compares
        ' with its target.
        Dim azureLevelName As String = levelCacheItem.Data.Rows(0).Field(Of String)("LevelName")

        ' Exit
        Return New JobHelperResult(information:=azureLevelName)

    End Function

#End Region

End Class

End Namespace
