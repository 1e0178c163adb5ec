Option Strict On

Imports GALROREN.Common.DAL
Imports System.IO
Imports GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Helpers.FileManagementHelper

    ''' <summary>
    ''' FTP operations against a server record looked up by id. Each public call logs in again,
    ''' reports failure through its return value, and keeps the detail in ErrorInfo instead of
    ''' throwing. The client and server settings live on the instance, so calls on one instance must
    ''' not overlap.
    ''' </summary>
    Public Class FileHelper

#Region " Globals and Properties "

        Protected _ftp As FTPClient

        ' The following property can be used to hold detailed information about upload and
        ' download errors.
        Property ErrorInfo As String

        Protected Property Server As String
        Protected Property Username As String
        Protected Property Password As String
        Protected Property PortNo As Integer?
        Protected Property IsSecure As Boolean
        ''' <summary>
        ''' Set by FTPLogin from the server record. ConformFTPFilePath prefixes it to every path, so
        ''' a login must run before any path is built.
        ''' </summary>
        Protected Property RootFolder As String

#End Region

#Region " Class Functions "
        ''' <summary>
        ''' Returns OK only when the server confirms the delete. ErrorInfo is written on failure
        ''' only, so a value left from an earlier call does not mean this one failed.
        ''' </summary>
        Function FTPDelete(remoteServerId As Integer, fileNameAndPath As String) As FileManagementConstants.FILE_MANAGEMENT_RESULT
            Try
                'Check the name of the file that we were provided... If no filename & path was provided
                'then we won't know what we're trying to delete.
                If String.IsNullOrEmpty(fileNameAndPath) Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                End If
                'Setup the connection parameters and connect to the remote server
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.CONNECTION_ERROR
                End If
                'Attempt to delete the file from the remote server
                If _ftp.FtpDelete(ConformFTPFilePath(fileNameAndPath)) Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OK
                End If
                ErrorInfo = _ftp.LastErrorMessage
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
            End Try
        End Function

        ''' <summary>
        ''' Deletes a directory
        ''' </summary>
        ''' <param name="remoteServerId"></param>
        ''' <param name="directoryFullName"></param>
        ''' <param name="isRecursive">When set to true, this will delete any sub-folders and files that may be contained within the directory.  
        ''' It will also remove files before trying to delete the target folder.  When set to false and the directory contains files or subfolders, the target folder cannot be deleted.</param>
        ''' <returns></returns>
        Function FTPDeleteDirectory(remoteServerId As Integer, directoryFullName As String, Optional isRecursive As Boolean = False) As FileManagementConstants.FILE_MANAGEMENT_RESULT
            Try
                'Check the name of the directory that we were provided... If no directoyfullname & path was provided
                'then we won't know what we're trying to delete.
                If String.IsNullOrEmpty(directoryFullName) Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                End If
                'Setup the connection parameters and connect to the remote server
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.CONNECTION_ERROR
                End If
                ' Nothing from either listing means the listing failed; an empty list means the
                ' folder has no entries of that kind. Both lists are taken before anything is
                ' deleted.
                Dim subFolders As List(Of String) = FTPItemList(remoteServerId, directoryFullName, False, True)
                If subFolders Is Nothing Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                End If
                Dim files As List(Of String) = FTPItemList(remoteServerId, directoryFullName, True)
                If files Is Nothing Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                End If
                If isRecursive Then
                    ' Sub-folders and files go first because the folder can only be removed once
                    ' empty. The first failure stops the walk and is returned as is; whatever was
                    ' already deleted stays deleted.
                    For Each subFolder As String In subFolders
                        ' Listed names are joined onto this folder with '/'. The recursive call
                        ' logs in again and replaces _ftp, so the final delete below uses the
                        ' client created last.
                        Dim subDeleteResult As FileManagementConstants.FILE_MANAGEMENT_RESULT = FTPDeleteDirectory(remoteServerId, $"{directoryFullName}/{subFolder}", True)
                        If subDeleteResult <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                            Return subDeleteResult
                        End If
                    Next
                    For Each fileItem As String In files
                        Dim subDeleteResult As FileManagementConstants.FILE_MANAGEMENT_RESULT = FTPDelete(remoteServerId, $"{directoryFullName}/{fileItem}")
                        If subDeleteResult <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                            Return subDeleteResult
                        End If
                    Next
                Else
                    ' Without isRecursive nothing inside is touched; a folder with any entry is
                    ' refused, with the reason in ErrorInfo.
                    If subFolders.Count > 0 Then
                        ErrorInfo = $"'{directoryFullName}' contains sub-folders and cannot be deleted"
                        Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                    End If
                    If files.Count > 0 Then
                        ErrorInfo = $"'{directoryFullName}' contains files and cannot be deleted"
                        Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                    End If
                End If

                'Attempt to delete the directory from the remote server
                If _ftp.FtpDeleteDirectory(ConformFTPFilePath(directoryFullName)) Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OK
                End If
                ErrorInfo = _ftp.LastErrorMessage
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
            End Try
        End Function

        Function FTPUpload(remoteServerId As Integer, sourceFilePath As String, targetFilePath As String) As FileManagementConstants.FILE_MANAGEMENT_RESULT
            Try
                'Check that we actually have a source file to send
                If Not File.Exists(sourceFilePath) Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.FILE_NOT_FOUND
                End If
                'Setup the connection parameters and connect to the remote server
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.CONNECTION_ERROR
                End If
                'Create any folders that need to be on the remote server
                Dim traversalPath As String = String.Empty
                ' Each folder level of the target is probed and created top down, so a parent
                ' always exists before its child. On Windows, 'in\daily\a.csv' probes '\in' and
                ' then '\in\daily'; a target with no folder part probes only '\'.
                Dim directoriesToCreate As String = System.IO.Path.GetDirectoryName(targetFilePath)
                Dim directories As String() = directoriesToCreate.Split("\"c)
                For Each directoryName As String In directories
                    traversalPath += $"\{directoryName}"
                    Try
                        ' The listing serves only as an existence probe. Any exception from it,
                        ' whatever the cause, leads to a create attempt.
                        _ftp.ListDirectoryDetail(ConformFTPFilePath(traversalPath))
                    Catch
                        If Not _ftp.FtpCreateDirectory(ConformFTPFilePath(traversalPath)) Then
                            ErrorInfo = _ftp.LastErrorMessage
                            Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                        End If
                    End Try
                Next
                'Upload the file
                If Not _ftp.Upload(sourceFilePath, ConformFTPFilePath(targetFilePath)) Then
                    ErrorInfo = _ftp.LastErrorMessage
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                End If
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OK
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
            End Try
        End Function

        ''' <summary>
        ''' Renames a file on the FTP server.  Does not move files; only use when needing to rename a file in the same folder; sourceFileName/targetFileName should be just the pure file name and not contain any additional path information
        ''' </summary>
        ''' <param name="remoteServerId"></param>
        ''' <param name="location"></param>
        ''' <param name="sourceFileName"></param>
        ''' <param name="targetFileName"></param>
        ''' <param name="overwrite">If true, will delete existing targetFileName before renaming file - does not return an error of file is not present</param>
        ''' <returns></returns>
        Function FTPRename(remoteServerId As Integer, location As String, sourceFileName As String, targetFileName As String, Optional overwrite As Boolean = False) As FileManagementConstants.FILE_MANAGEMENT_RESULT
            Try
                'Setup the connection parameters and connect to the remote server
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.CONNECTION_ERROR
                End If
                ' Bare names below resolve against this folder, which is why source and target
                ' must not carry paths.
                _ftp.CurrentDirectory = ConformFTPFilePath(location, True)
                ' With overwrite, an existing target is removed first; a missing target is not an
                ' error.
                If overwrite And _ftp.FtpFileExists(targetFileName) Then
                    If Not _ftp.FtpDelete(targetFileName) Then
                        ErrorInfo = _ftp.LastErrorMessage
                        Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                    End If
                End If
                'Attempt to rename the file on the remote server
                If Not _ftp.FtpRename(sourceFileName, targetFileName) Then
                    ErrorInfo = _ftp.LastErrorMessage
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                End If
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OK
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
            End Try
        End Function

        ''' <summary>
        ''' Does not currently account for partial move success. For example, if the file is up-loaded successfully but the
        ''' original file cannot be deleted. In this situation we either need to work-out how to roll-back the upload or let
        ''' the Import re-sub start again and handle how files are moved.
        ''' </summary>
        ''' <param name="remoteServerId"></param>
        ''' <param name="sourceFilePath"></param>
        ''' <param name="sourceFileNameAndFolder"></param>
        ''' <param name="targetFileFullName"></param>
        ''' <returns></returns>
        Function FTPMove(remoteServerId As Integer, sourceFilePath As String, sourceFileNameAndFolder As String, targetFileFullName As String) As FileManagementConstants.FILE_MANAGEMENT_RESULT
            Try
                'Setup the connection parameters and connect to the remote server
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.CONNECTION_ERROR
                End If
                _ftp.CurrentDirectory = ConformFTPFilePath(System.IO.Path.GetDirectoryName(sourceFilePath), True)
                'Create any folders that need to be on the remote server
                If Not _ftp.FtpCreateDirectory(ConformFTPFilePath(Path.GetDirectoryName(targetFileFullName))) Then 'FTPClient does not return an error if the directory already exists
                    ErrorInfo = _ftp.LastErrorMessage
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                End If
                'Upload the file
                If Not _ftp.Upload(sourceFilePath, ConformFTPFilePath(targetFileFullName)) Then
                    ErrorInfo = _ftp.LastErrorMessage
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                End If
                'Attempt to delete the file from the remote server
                If Not _ftp.FtpDelete(ConformFTPFilePath(sourceFileNameAndFolder)) Then
                    ErrorInfo = _ftp.LastErrorMessage
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
                End If
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OK
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
            End Try
        End Function

        ''' <summary>
        ''' Success is FILE_EXISTS or FILE_NOT_FOUND, never OK, so callers must test for those two.
        ''' </summary>
        Function FTPFileExists(remoteServerId As Integer, fileFullPath As String) As FileManagementConstants.FILE_MANAGEMENT_RESULT
            Try
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.CONNECTION_ERROR
                End If
                If _ftp.FtpFileExists(ConformFTPFilePath(fileFullPath)) Then
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.FILE_EXISTS
                End If
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.FILE_NOT_FOUND
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OPERATION_FAILED
            End Try
        End Function

        ''' <summary>
        ''' Returns DateTime.MinValue on error; if Date is to be returned, error is possible in that case too
        ''' </summary>
        ''' <param name="remoteServerId"></param>
        ''' <param name="fileFullPath"></param>
        ''' <returns></returns>
        Function GetFileTimeStamp(remoteServerId As Integer, fileFullPath As String) As DateTime
            ' DateTime.MinValue is the only failure signal; check ErrorInfo when it comes back.
            Try
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    ErrorInfo = "Failed to connect to FTP"
                    Return DateTime.MinValue
                End If
                Return _ftp.FileTimeStamp(ConformFTPFilePath(fileFullPath))
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return DateTime.MinValue
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing on error; if List is to be returned, error is possible in that case too
        ''' </summary>
        ''' <param name="remoteServerId"></param>
        ''' <param name="location"></param>
        ''' <returns></returns>
        Function FTPFileList(remoteServerId As Integer, location As String) As List(Of String)
            Try
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    ErrorInfo = "Failed to connect to FTP"
                    Return Nothing
                End If
                Return _ftp.ListDirectory(ConformFTPFilePath(location, True))
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns samples of Nothing, List.Empty and filled List; if List is to be returned, error is possible in that case too
        ''' Nothing = error
        ''' List.Empty = No items in directory or, if invalid directory, an error has occurred which is recorded in ErrorInfo
        ''' List = there are results in the list
        ''' </summary>
        ''' <param name="remoteServerId"></param>
        ''' <param name="location"></param>
        ''' <param name="isFileOnly">If true, will not return subfolders</param>
        ''' <param name="isDirectoryOnly">If true, will return directories only</param>
        ''' <returns></returns>
        Function FTPItemList(remoteServerId As Integer, location As String, Optional isFileOnly As Boolean = False, Optional isDirectoryOnly As Boolean = False) As List(Of String)
            Try
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    ErrorInfo = "Failed to connect to FTP"
                    Return Nothing
                End If
                Dim items As New List(Of String)
                ' Entries are filtered by type. With both isFileOnly and isDirectoryOnly set,
                ' every entry is skipped and the list comes back empty.
                For Each item As FTPFileInfo In _ftp.ListDirectoryDetail(ConformFTPFilePath(location, True))
                    If isFileOnly AndAlso item.FileType = FTPFileInfo.DirectoryEntryTypes.Directory Then
                        Continue For
                    ElseIf isDirectoryOnly AndAlso item.FileType <> FTPFileInfo.DirectoryEntryTypes.Directory Then
                        Continue For
                    End If
                    ' FTPDeleteDirectory joins each name onto the listed folder with '/', so these
                    ' must stay names relative to location.
                    items.Add(item.Filename)
                Next
                Return items
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing on error; if List is to be returned, error is possible in that case too
        ''' </summary>
        ''' <param name="remoteServerId"></param>
        ''' <param name="location"></param>
        ''' <returns></returns>
        Function FTPFileListRecurse(remoteServerId As Integer, location As String) As List(Of String)
            Try
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    ErrorInfo = "Failed to connect to FTP"
                    Return Nothing
                End If
                ' location is passed unchanged, so RootFolder is not applied and the caller must
                ' give the full server path.
                Return _ftp.ListDirectoryR(location)
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing on error; if MemoryStream is to be returned, error is possible in that case too
        ''' </summary>
        ''' <param name="remoteServerId"></param>
        ''' <param name="target"></param>
        ''' <returns></returns>
        Function FTPDownloadToStream(remoteServerId As Integer, target As String) As MemoryStream
            Try
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    ErrorInfo = "Failed to connect to FTP"
                    Return Nothing
                End If

                Return _ftp.DownloadToStream(ConformFTPFilePath(target, True))
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Downloads a file from the FTP server
        ''' </summary>
        ''' <param name="remoteServerId">ID of remote FTP server</param>
        ''' <param name="sourceFilename">Name of the remote file to download, relative to the root folder setup on the remote server record + any folder structure within the remote server</param>
        ''' <param name="downloadFilePath">Full path on local system of file to save to</param>
        ''' <returns></returns>
        Function FTPDownload(remoteServerId As Integer, sourceFilename As String, downloadFilePath As String) As Boolean
            ' Unlike the other operations this returns only True or False; the reason for False is
            ' in ErrorInfo.
            Try
                If FTPLogin(remoteServerId) <> FileManagementConstants.FILE_MANAGEMENT_RESULT.OK Then
                    ErrorInfo = "Failed to connect to FTP"
                    Return False
                End If

                If Not _ftp.Download(ConformFTPFilePath(sourceFilename, True), New FileInfo(downloadFilePath), True) Then
                    ErrorInfo = _ftp.LastErrorMessage
                    Return False
                End If

                Return True
            Catch ex As Exception
                ErrorInfo = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Logs-in to FTP using provided server details and sets up the FTP variable. Note that this does not automatically
        ''' move into the specified folder - if it's important to switch into a specific folder on the FTP site, use CWD(ftp, folderName)
        ''' straight afterwards
        ''' </summary>
        ''' <param name="remoteServerId">ID of remote FTP server record in DB</param>
        ''' <param name="skipLogin">When false, log-in to FTP server; if the calling routine just needs to resolve the server information and not log into FTP, set this to true</param>
        ''' <returns></returns>
        Protected Function FTPLogin(remoteServerId As Integer, Optional skipLogin As Boolean = False) As FileManagementConstants.FILE_MANAGEMENT_RESULT
            Try
                ' The record must match exactly one row; none or several rows end in
                ' CONNECTION_ERROR.
                Dim remoteServers As DataTable = APSV.DataLayer.RemoteServer.Get(remoteServerId, Nothing).Data
                ' Any exception here is caught below and also ends in CONNECTION_ERROR. That
                ' includes a missing table and a null PORT or ISSECURE value, which Field(Of
                ' Integer) and Field(Of Boolean) cannot convert.
                If remoteServers IsNot Nothing And remoteServers.Rows IsNot Nothing And remoteServers.Rows.Count = 1 Then
                    ' These settings are overwritten on every call, so RootFolder and the rest
                    ' always describe the server looked up last.
                    Server = remoteServers.Rows(0).Field(Of String)(RemoteServer.Fields.SERVERNAME)
                    Username = remoteServers.Rows(0).Field(Of String)(RemoteServer.Fields.USERNAME)
                    Password = remoteServers.Rows(0).Field(Of String)(RemoteServer.Fields.LOGINPASSWORD)
                    PortNo = remoteServers.Rows(0).Field(Of Integer)(RemoteServer.Fields.PORT)
                    IsSecure = remoteServers.Rows(0).Field(Of Boolean)(RemoteServer.Fields.ISSECURE)
                    RootFolder = remoteServers.Rows(0).Field(Of String)(RemoteServer.Fields.ROOTFOLDER)
                    If Not skipLogin Then
                        ' A new client replaces _ftp on every login. With skipLogin only the
                        ' settings above change, and _ftp stays as it was, possibly Nothing.
                        _ftp = New FTPClient(Server, Username, Password, Nothing) With {
                            .Port = CStr(PortNo.Value),
                            .IsSecure = IsSecure
                        }
                    End If
                    Return FileManagementConstants.FILE_MANAGEMENT_RESULT.OK
                End If
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.CONNECTION_ERROR
            Catch
                Return FileManagementConstants.FILE_MANAGEMENT_RESULT.CONNECTION_ERROR
            End Try
        End Function

        ''' <summary>
        ''' Sets paths to use /'s and or merges RootFolder of remoteServers with filePath
        ''' Note that this should not be constructed with paths using a drive letter and / as it will not do what you think it should do - only pass in relative paths here
        ''' Path will not be modified if file operation should be done using file path relative to RootFolder only
        ''' </summary>
        ''' <returns></returns>
        Protected Function ConformFTPFilePath(filePath As String, Optional forceInitialSlash As Boolean = False) As String
            ' With RootFolder 'exports', 'in/a#1.csv' becomes 'exports/in/a%231.csv', or
            ' '/exports/in/a%231.csv' with forceInitialSlash. Backslashes from the input or from
            ' Path.Combine all end up as '/'.
            Dim result As String = filePath
            ' Path.Combine returns filePath alone when it is rooted, for example when it starts
            ' with the platform's directory separator, so such a path loses RootFolder. A null
            ' filePath throws.
            If RootFolder IsNot Nothing AndAlso RootFolder <> "" Then
                result = IO.Path.Combine(RootFolder, filePath)
            End If
            If forceInitialSlash AndAlso Not (result.StartsWith("\") Or result.StartsWith("/")) Then
                result = "/" & result
            End If
            ' Only '#' is escaped, as %23; every other character, '%' included, passes through
            ' unchanged.
            Return result.Replace("\", "/").Replace("#", "%23")
        End Function

#End Region

#Region "Utility functions"

        Public Function GetFileInformation(filePath As String, Optional isRetry As Boolean = False) As HelperFileInfo
            ' Cleared first so that afterwards ErrorInfo reflects only this call.
            ErrorInfo = Nothing
            Try
                If Not IO.File.Exists(filePath) Then
                    ErrorInfo = "An error occurred while getting file information: file does not exist"
                    ' Every failure returns a HelperFileInfo with all fields Nothing, and
                    ' ErrorInfo holds the reason.
                    Return New HelperFileInfo
                End If
                Dim checksum As String = CalcMD5.CalcChecksum(filePath)
                Dim info As New FileInfo(filePath)

                Dim fileSize As Long? = info.Length
                ' Megabytes use 1024 as the base: 5,242,880 bytes gives 5.
                Dim fileSizeMB As Decimal? = If(fileSize.HasValue, ((Convert.ToDecimal(fileSize) / 1024) / 1024), Nothing)
                If Not fileSize.HasValue AndAlso Not isRetry Then
                    'It is possible that the file generation has not been completed yet. Wait 2 seconds and try again...
                    System.Threading.Thread.Sleep(2000)
                    Return GetFileInformation(filePath, True)
                End If
                If Not fileSize.HasValue Then
                    ErrorInfo = "An error occurred while getting file information: file size could not be retrieved"
                    Return New HelperFileInfo
                End If

                If checksum Is Nothing Then
                    ErrorInfo = "An error occurred while getting file information: checksum could not be retrieved"
                    Return New HelperFileInfo
                End If

                Return New HelperFileInfo With {
                    .Checksum = checksum,
                    .Filesize = fileSize,
                    .FileSizeMB = fileSizeMB
                }

            Catch ex As Exception
                ErrorInfo = $"An error occurred while getting file information: {ex.Message}"
                Return New HelperFileInfo
            End Try
        End Function

#End Region

    End Class

    ''' <summary>
    ''' All fields Nothing is the failure shape from FileHelper.GetFileInformation; the cause is in
    ''' that FileHelper's ErrorInfo.
    ''' </summary>
    Public Class HelperFileInfo
        Sub New()
            Checksum = Nothing
            Filesize = Nothing
            FileSizeMB = Nothing
        End Sub

        Property Checksum As String
        Property Filesize As Long?
        Property FileSizeMB As Decimal?


    End Class

End Namespace
