' Wraps an SSH.NET SftpClient for one remote server record, offering existence checks, listings,
' deletes, downloads and uploads that report failures through SFTPHelperResult instead of
' throwing. Operations go through the private Initialise first. Initialise loads the server row
' once, then connects or reconnects after a drop, and moves into the root folder. DownloadFile
' reaches it via DownloadFileToMemoryStream. The client and the loaded server fields are shared
' instance state. Disconnect disposes the client, and the next operation connects again without
' reloading the row.
Imports GALROREN.Common.DAL
Imports Renci.SshNet

Namespace Global.GALROREN.Common.Helpers.SFTPHelper

	Public Class SFTPHelper

        ''' <summary>
        ''' Set only after the row loads and is confirmed as SFTP. While False, each call reloads
        ''' the row, so a wrong server type is reported on every call.
        ''' </summary>
        Private _isInitialised As Boolean
        Private _client As SftpClient
        ''' <summary>
        ''' When True, the root folder is neither created nor entered, and the login directory stays
        ''' current.
        ''' </summary>
        Private ReadOnly _isUseExplicatPath As Boolean
        ''' <summary>
        ''' Optional progress callback, invoked with a connect or disconnect message and True.
        ''' Nothing turns it off.
        ''' </summary>
        Private ReadOnly _addInfo As Action(Of String, Boolean)
        Private ReadOnly _remoteServerID As Integer?

        'Data Items
        Private _serverTypeID As DAL.Constants.Enums.RemoteServerType
        ''' <summary>
        ''' Filled from the server row on the first successful Initialise and reused for reconnects.
        ''' _rootFolder falls back to "/" when blank.
        ''' </summary>
        Private _serverName As String
        Private _userName As String
        Private _loginPassword As String
        Private _port As Integer
        Private _isSecure As Boolean
        Private _rootFolder As String

        Public Sub New(ByVal remoteServerID As Integer, Optional ByVal isUseExplicitPath As Boolean = False, Optional addInfo As Action(Of String, Boolean) = Nothing)
            _remoteServerID = remoteServerID
            _isUseExplicatPath = isUseExplicitPath
            _addInfo = addInfo
        End Sub

        'Main Public Methods
        Public Function PathExists(ByVal fileOrFolderFullName As String) As Models.SFTPHelperResult

            ' A missing path is a normal result with PathExists False, not a critical error. Only
            ' a failed connection or an exception from Exists produces an error, and both also
            ' leave PathExists False.
            Dim isResult As Models.SFTPHelperResult

            'Initialise SFTP
            isResult = Initialise()
            If isResult.IsCriticalError Then Return isResult

            Try
                'Check the path
                If Not _client.Exists(fileOrFolderFullName) Then
                    Return New Models.SFTPHelperResult(False)
                End If

            Catch ex As Exception
                Return New Models.SFTPHelperResult(ex, String.Format("{0} getting the check the path exists '{1}'", "An error occurred while", fileOrFolderFullName))
            End Try

            Return New Models.SFTPHelperResult(True)

        End Function


        ''' <summary>
        ''' Listing failures never become errors here, because GetFolderContents returns an empty or
        ''' partial list for unreadable directories. An empty Folder can therefore mean an empty
        ''' folder or an unreadable one.
        ''' </summary>
        Public Function ListFolderContents(Optional ByVal folderFullName As String = Nothing,
                                           Optional ByVal isFolderOnly As Boolean = False,
                                           Optional ByVal isFileOnly As Boolean = False,
                                           Optional ByVal isRecursive As Boolean = False) As Models.SFTPHelperResult

            Dim isResult As Models.SFTPHelperResult

            'Initialise SFTP
            isResult = Initialise()
            If isResult.IsCriticalError Then Return isResult

            Return New Models.SFTPHelperResult(GetFolderContents(folderFullName, isFolderOnly, isFileOnly, isRecursive))

        End Function

        ''' <summary>
        ''' With isRecursive False, a folder with any content is refused. isNotErrorOnNotExists
        ''' turns a missing folder into success.
        ''' </summary>
        Public Function DeleteFolder(ByVal folderFullName As String,
                                     Optional ByVal isRecursive As Boolean = False,
                                     Optional isNotErrorOnNotExists As Boolean = False) As Models.SFTPHelperResult

            Dim isResult As Models.SFTPHelperResult

            'Initialise SFTP
            isResult = Initialise()
            If isResult.IsCriticalError Then Return isResult

            Return DeleteFolderAndContents(folderFullName, isRecursive, isNotErrorOnNotExists)

        End Function

        Public Function DeleteFile(ByVal sourceFilePathAndName As String) As Models.SFTPHelperResult

            Dim isResult As Models.SFTPHelperResult

            'Initialise SFTP
            isResult = Initialise()
            If isResult.IsCriticalError Then Return isResult

            Try
                'Delete the File
                _client.DeleteFile(sourceFilePathAndName)

            Catch ex As Exception
                Return New Models.SFTPHelperResult(ex, String.Format("{0} deleting the file '{1}'", "An error occurred while", sourceFilePathAndName))
            End Try

            Return New Models.SFTPHelperResult()

        End Function


        Public Function DownloadFileToMemoryStream(ByVal sourceFilePathAndName As String) As Models.SFTPHelperResult

            Dim isResult As Models.SFTPHelperResult

            'Initialise SFTP
            isResult = Initialise()
            If isResult.IsCriticalError Then Return isResult

            ' The download leaves Position at the end of the stream. ToArray ignores Position, but
            ' any other reader must set Position to 0 first.
            Dim ms As New IO.MemoryStream

            Try
                'Download the File
                _client.DownloadFile(sourceFilePathAndName, ms)

            Catch ex As Exception
                Return New Models.SFTPHelperResult(ex, String.Format("{0} downloading the file '{1}'", "An error occurred while", sourceFilePathAndName))
            End Try

            Return New Models.SFTPHelperResult(ms)

        End Function

        ''' <summary>
        ''' The file is fetched fully into memory first, so the local disk is touched only after the
        ''' download succeeds.
        ''' </summary>
        Public Function DownloadFile(ByVal sourceFilePathAndName As String, ByVal downloadFilePathAndName As String) As Models.SFTPHelperResult

            Try
                Dim isResult As Models.SFTPHelperResult = DownloadFileToMemoryStream(sourceFilePathAndName)
                If isResult.IsCriticalError Then Return isResult

                'Save the File locally
                If IO.File.Exists(downloadFilePathAndName) Then
                    'Remove readonly flag
                    Dim fileinfo As New System.IO.FileInfo(downloadFilePathAndName)
                    ' File.Delete throws on a read-only file, so the flag is cleared before an
                    ' existing local copy is replaced.
                    fileinfo.IsReadOnly = False

                    IO.File.Delete(downloadFilePathAndName)
                End If

                If Not IO.Directory.Exists(IO.Path.GetDirectoryName(downloadFilePathAndName)) Then
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(downloadFilePathAndName))
                End If

                IO.File.WriteAllBytes(downloadFilePathAndName, isResult.FileMemoryStream.ToArray())

            Catch ex As Exception
                Return New Models.SFTPHelperResult(ex, String.Format("{0} downloading the file '{1}'", "An error occurred while", sourceFilePathAndName))
            End Try

            Return New Models.SFTPHelperResult(downloadFilePathAndName)

        End Function

        Public Function DownloadFileToFolder(ByVal sourceFilePathAndName As String,
                                             ByVal fileName As String,
                                             ByVal fileExtension As String,
                                             Optional ByVal fileFolder As String = Nothing) As Models.SFTPHelperResult
            ' The default folder is an APSV.AppNamespace subfolder of the temp path. fileExtension
            ' is appended as given, so it must include its dot: "report" and ".csv" give
            ' "report.csv".
            If fileFolder Is Nothing Then fileFolder = IO.Path.Combine(IO.Path.GetTempPath, APSV.AppNamespace)
            Dim downloadFilePathAndName As String = IO.Path.Combine(fileFolder, String.Format("{0}{1}", fileName, fileExtension))
            Return DownloadFile(sourceFilePathAndName, downloadFilePathAndName)
        End Function

        Public Function UploadFile(ByVal sourceFilePathAndName As String,
                                   Optional ByVal uploadFilePathAndName As String = Nothing,
                                   Optional ByVal deleteSourceFile As Boolean = False) As Models.SFTPHelperResult

            Dim isResult As Models.SFTPHelperResult

            'Initialise SFTP
            isResult = Initialise()
            If isResult.IsCriticalError Then Return isResult

            ' Without a target, the file goes to its bare name, relative to the current remote
            ' directory, which is the root folder unless explicit paths are used.
            If uploadFilePathAndName Is Nothing Then
                uploadFilePathAndName = IO.Path.GetFileName(sourceFilePathAndName)
            End If

            Try
                'Upload the File
                Dim pos As Integer = uploadFilePathAndName.LastIndexOfAny({"/"c, "\"c})
                Dim path As String = If(pos > 0, uploadFilePathAndName.Substring(0, pos), Nothing)
                isResult = CreateMissingFolder(path)
                If isResult.IsCriticalError Then Return isResult

                Using fs As IO.FileStream = IO.File.OpenRead(sourceFilePathAndName)
                    _client.UploadFile(fs, uploadFilePathAndName)
                End Using

                ' This is reached only when the upload did not throw, so a failed upload keeps the
                ' local file.
                If deleteSourceFile Then
                    IO.File.Delete(sourceFilePathAndName)
                End If

            Catch ex As Exception
                Return New Models.SFTPHelperResult(ex, String.Format("{0} uploading the file '{1}'", "An error occurred while", sourceFilePathAndName))
            End Try

            Return New Models.SFTPHelperResult()

        End Function


        Public Function UploadFolder(ByVal sourceFolderPathAndName As String,
                                     Optional ByVal uploadFolderPathAndName As String = Nothing,
                                     Optional ByVal deleteSourceFolder As Boolean = False) As Models.SFTPHelperResult

            Dim isResult As Models.SFTPHelperResult

            'Initialise SFTP
            isResult = Initialise()
            If isResult.IsCriticalError Then Return isResult

            Try
                'Upload the files
                For Each file In IO.Directory.GetFiles(sourceFolderPathAndName, "*", IO.SearchOption.AllDirectories)
                    Dim uploadPathAndFile As String
                    If uploadFolderPathAndName IsNot Nothing Then
                        ' Swaps the local prefix for the target and turns backslashes into
                        ' slashes. Source "C:\out", target "remote" and file "C:\out\sub\a.txt"
                        ' give "remote/sub/a.txt".
                        uploadPathAndFile = file.Replace(sourceFolderPathAndName, uploadFolderPathAndName).Replace("\", "/")
                    Else
                        ' The local folder's own name becomes the remote top folder. Source
                        ' "C:\out" and file "C:\out\sub\a.txt" give "out" plus "/sub/a.txt", and
                        ' TrimStart drops the extra slash, giving "out/sub/a.txt". A trailing
                        ' separator on the source gives the same result.
                        uploadPathAndFile = IO.Path.GetFileName(sourceFolderPathAndName.TrimEnd("\"c, "/"c)) & "/" & file.Replace(sourceFolderPathAndName, "").Replace("\", "/").TrimStart("/"c)
                    End If
                    isResult = UploadFile(file, uploadPathAndFile)
                    If isResult.IsCriticalError Then Return isResult
                Next

                If deleteSourceFolder Then
                    IO.Directory.Delete(sourceFolderPathAndName, True)
                End If

            Catch ex As Exception
                Return New Models.SFTPHelperResult(ex, String.Format("{0} uploading the folder '{1}'", "An error occurred while", sourceFolderPathAndName))
            End Try

            Return New Models.SFTPHelperResult()

        End Function

        ''' <summary>
        ''' Disposes and drops the client so the next operation builds a fresh one. The loaded
        ''' server details and _isInitialised are kept. With no client, this returns success without
        ''' doing anything.
        ''' </summary>
        Public Function Disconnect() As Models.SFTPHelperResult

            Try
                If _client Is Nothing = False Then
                    If _addInfo IsNot Nothing Then _addInfo.Invoke(String.Format("Disconnecting from SFTP server '{0}' ... @{1}", _serverName, APSV.LocalDateTime), True)

                    If _client.IsConnected Then
                        _client.Disconnect()
                    End If
                    _client.Dispose()
                    _client = Nothing
                End If

            Catch ex As Exception
                Return New Models.SFTPHelperResult(ex, String.Format("{0} disconnecting", "An error occurred while"))
            End Try

            Return New Models.SFTPHelperResult()

        End Function

        'Supplementary Private Methods
        Private Function Initialise() As Models.SFTPHelperResult

            ' Any early return below leaves _isInitialised False, so the next call repeats the
            ' lookup.
            If Not _isInitialised Then

                'Retrieve the server info
                Dim cacheItem As DAL.Framework.CacheItem = APSV.DataLayer.RemoteServer.Get(_remoteServerID, Nothing)
                ' A failed lookup and a result that is not a single row are both returned as
                ' errors. The latter is flagged through the single-row argument.
                If Not cacheItem.Success Then
                    Return New Models.SFTPHelperResult(cacheItem)
                ElseIf Not cacheItem.IsSingleRow Then
                    Return New Models.SFTPHelperResult(cacheItem, True)
                End If

                _serverTypeID = cacheItem.Data.Rows(0).Field(Of Integer)(DAL.Silos.RemoteServer.Fields.SERVERTYPEID)
                _serverName = cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.SERVERNAME)
                _userName = cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.USERNAME)
                _loginPassword = cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.LOGINPASSWORD)
                _port = cacheItem.Data.Rows(0).Field(Of Integer)(DAL.Silos.RemoteServer.Fields.PORT)
                _isSecure = cacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.RemoteServer.Fields.ISSECURE)
                _rootFolder = cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.ROOTFOLDER)
                If String.IsNullOrWhiteSpace(_rootFolder) Then
                    _rootFolder = "/"
                End If

                'check the server type
                If _serverTypeID <> DAL.Constants.Enums.RemoteServerType.SFTP Then
                    Return New Models.SFTPHelperResult(criticalErrorMessage:="Remote Server Type is not SFTP")
                End If

                _isInitialised = True

            End If

            'connect to the client
            If _client Is Nothing OrElse Not _client.IsConnected Then
                ' Runs on first use and whenever the connection has dropped, so each operation
                ' reconnects by itself. An old client is disposed rather than reused.
                Try
                    'Initialise the FTP object

                    If _addInfo IsNot Nothing Then _addInfo.Invoke(String.Format("Connecting to SFTP server '{0}' ... @{1}", _serverName, APSV.LocalDateTime), True)

                    If _client IsNot Nothing Then _client.Dispose()
                    ' Sends keep-alive messages every minute to hold the session open between
                    ' operations.
                    _client = New SftpClient(_serverName, _port, _userName, _loginPassword) With {.KeepAliveInterval = New TimeSpan(0, 1, 0)}
                    _client.Connect()


                Catch ex As Exception
                    Return New Models.SFTPHelperResult(ex, String.Format("{0} connecting to SFTP server '{1}'", "An error occurred while", _serverName))
                End Try

                ' Every new session starts in the login directory, so this runs after each
                ' connect. If it fails, the connection is closed so the next call starts over.
                Dim result As Models.SFTPHelperResult = SetWorkingDirectory()
                If result.IsCriticalError Then
                    Disconnect()
                    Return result
                End If

            End If

            Return New Models.SFTPHelperResult()

        End Function

        ''' <summary>
        ''' Splits each remote full name into Path (ending in a separator) and Name. A blank name
        ''' lists the working directory. A listing that throws yields an empty list, for nested
        ''' folders too. Recursion ignores the filters, and children are added before their folder's
        ''' own entry: "/a/b" holding "c.txt" gives c.txt, then b. Setting both filters adds
        ''' nothing.
        ''' </summary>
        Private Function GetFolderContents(ByVal folderFullName As String, Optional ByVal isDirectoryOnly As Boolean = False, Optional ByVal isFileOnly As Boolean = False, Optional ByVal isRecursive As Boolean = False) As Models.SFTPFolder

            If String.IsNullOrWhiteSpace(folderFullName) Then
                folderFullName = _client.WorkingDirectory
            End If

            Dim sftpFolder As New Models.SFTPFolder
            Dim files As IEnumerable(Of Sftp.ISftpFile) = New List(Of Sftp.ISftpFile)
            Try
                files = _client.ListDirectory(folderFullName)
            Catch ex As Exception
                Return sftpFolder
            End Try
            For Each file As Sftp.ISftpFile In files
                ' Skipping the self and parent entries keeps recursion from looping back up.
                If file.Name <> "." AndAlso file.Name <> ".." Then

                    Dim type As Constants.FolderContentType = If(file.IsDirectory, Constants.FolderContentType.Folder, Constants.FolderContentType.File)

                    If isRecursive AndAlso type = Constants.FolderContentType.Folder Then
                        Dim sftpFolders As Models.SFTPFolder = GetFolderContents(file.FullName, isDirectoryOnly, isFileOnly, isRecursive)
                        sftpFolder.AddRange(sftpFolders)
                    End If

                    If Not isDirectoryOnly OrElse type <> Constants.FolderContentType.File Then
                        If Not isFileOnly OrElse type <> Constants.FolderContentType.Folder Then
                            sftpFolder.Add(New Models.SFTPFolderContent(type, file.FullName.Substring(0, file.FullName.Length - file.Name.Length), file.Name))
                        End If
                    End If

                End If
            Next

            Return sftpFolder

        End Function

        ''' <summary>
        ''' Deletes depth first: files are removed and subfolders cleared by recursive calls, so the
        ''' folder is empty when DeleteDirectory runs. A failure part way leaves earlier deletions
        ''' done. PathExists re-runs Initialise, which reconnects only if the session dropped.
        ''' </summary>
        Private Function DeleteFolderAndContents(ByVal folderFullName As String, ByVal isRecursive As Boolean, Optional ByVal isNotErrorOnNotExists As Boolean = False) As Models.SFTPHelperResult

            Try
                Dim result As Models.SFTPHelperResult = PathExists(folderFullName)
                If result.IsCriticalError Then Return result

                If Not result.PathExists Then
                    If isNotErrorOnNotExists Then Return New Models.SFTPHelperResult()
                    Return New Models.SFTPHelperResult(criticalErrorMessage:=$"'{folderFullName}' does not exist")
                End If

                Dim contents As Models.SFTPFolder = GetFolderContents(folderFullName)

                If Not isRecursive AndAlso contents.Count > 0 Then
                    Return New Models.SFTPHelperResult(criticalErrorMessage:=$"Folder '{folderFullName}' is not empty")
                End If

                For Each content In contents
                    If content.Type = Constants.FolderContentType.Folder Then
                        ' Nested folders are always deleted with their contents.
                        result = DeleteFolderAndContents(content.FullName, True)
                        If result.IsCriticalError Then Return result
                    Else
                        _client.DeleteFile(content.FullName)
                    End If
                Next

                _client.DeleteDirectory(folderFullName)
            Catch ex As Exception
                Return New Models.SFTPHelperResult(ex, String.Format("{0} deleting the folder contents '{1}'", "An error occurred while", folderFullName))
            End Try

            Return New Models.SFTPHelperResult()

        End Function

        ''' <summary>
        ''' Creates a folder and its missing ancestors by handling the part before the last
        ''' separator first. "a/b/c" recurses to "a/b", then to "a" (pos -1, no parent), then
        ''' creates "a", "a/b" and "a/b/c" in that order, skipping any that exist. "/x" gets no
        ''' parent check, and Nothing does nothing.
        ''' </summary>
        Private Function CreateMissingFolder(ByVal uploadPath As String) As Models.SFTPHelperResult

            If uploadPath IsNot Nothing Then
                Dim pos As Integer = uploadPath.LastIndexOfAny({"/"c, "\"c})
                Dim path As String = If(pos > 0, uploadPath.Substring(0, pos), Nothing)

                Try
                    If Not String.IsNullOrEmpty(path) AndAlso Not _client.Exists(path) Then
                        Dim result As Models.SFTPHelperResult = CreateMissingFolder(path)
                        If result.IsCriticalError Then Return result
                    End If
                    If Not _client.Exists(uploadPath) Then
                        _client.CreateDirectory(uploadPath)
                    End If
                Catch ex As Exception
                    Return New Models.SFTPHelperResult(ex, String.Format("{0} create the folder '{1}'", "An error occurred while", uploadPath))
                End Try

            End If

            Return New Models.SFTPHelperResult()

        End Function

        ''' <summary>
        ''' With explicit paths off, the root is created if missing and made current, so callers'
        ''' relative paths resolve under it. A root of "/" already exists, so only the directory
        ''' change happens. With explicit paths on, nothing changes.
        ''' </summary>
        Private Function SetWorkingDirectory() As Models.SFTPHelperResult

            Try
                ' To support sites with allocated root folders, we must always use an explicit root folder set in the RemoteServer table
                If Not _isUseExplicatPath Then

                    ' Test the root folder exist before setting it as the current folder
                    Dim isResult As Models.SFTPHelperResult = CreateMissingFolder(_rootFolder)
                    If isResult.IsCriticalError Then Return isResult

                    ' Set the current folder to the working root folder
                    _client.ChangeDirectory(_rootFolder)
                End If

            Catch ex As Exception
                Return New Models.SFTPHelperResult(ex, String.Format("{0} setting the SFTP Working Directory", "An error occurred while"))
            End Try

            Return New Models.SFTPHelperResult()

        End Function

	End Class

End Namespace
