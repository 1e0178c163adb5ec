Imports System.IO
Imports System.Net

Namespace Global.GALROREN.Common.Helpers.FileManagementHelper

  ''' <summary>
  ''' One entry of a detailed FTP directory listing.
  ''' </summary>
  Public Class FTPFileInfo

    ''' <summary>
    ''' Directory covers both Unix "d" lines and lines marked &lt;DIR&gt;; every other entry is
    ''' File.
    ''' </summary>
    Public Enum DirectoryEntryTypes
      File
      Directory
    End Enum

    Public Property Filename As String
    Public Property FileType As DirectoryEntryTypes
    ''' <summary>
    ''' Size in bytes as parsed from the listing, or 0 when it could not be read.
    ''' </summary>
    Public Property Size As Long

  End Class

  ''' <summary>
  ''' FTP (or FTPS when IsSecure) client over FtpWebRequest. Paths are relative to CurrentDirectory
  ''' unless they start with "/". Each operation returns False or Nothing on failure and keeps the
  ''' reason in LastErrorMessage.
  ''' </summary>
  Public Class FTPClient

    Private ReadOnly _server As String
    Private ReadOnly _credentials As NetworkCredential

    Public Sub New(server As String, userName As String, password As String, Optional domain As String = Nothing)
      _server = server
      _credentials = If(domain Is Nothing, New NetworkCredential(userName, password), New NetworkCredential(userName, password, domain))
    End Sub

    Public Property Port As String = "21"
    Public Property IsSecure As Boolean
    ''' <summary>
    ''' The base for relative paths; with "/in/" and "a.txt" the request goes to "/in/a.txt".
    ''' </summary>
    Public Property CurrentDirectory As String = "/"
    ''' <summary>
    ''' Written only on failure, so after a success it still holds the previous error; check the
    ''' return value first.
    ''' </summary>
    Public Property LastErrorMessage As String

    Private Function Address(remotePath As String) As Uri
      Dim path As String = If(remotePath, "").Replace("\", "/")
      If Not path.StartsWith("/") Then path = If(CurrentDirectory, "/").TrimEnd("/"c) & "/" & path
      Dim host As String = _server
      If host.Contains("://") Then host = New Uri(host).Host
      Return New Uri($"ftp://{host}:{Port}{path}")
    End Function

    ''' <summary>
    ''' Every request uses passive mode and binary transfers, and SSL when IsSecure is set.
    ''' </summary>
    Private Function Request(remotePath As String, method As String) As FtpWebRequest
      Dim ftp = CType(WebRequest.Create(Address(remotePath)), FtpWebRequest)
      ftp.Method = method
      ftp.Credentials = _credentials
      ftp.EnableSsl = IsSecure
      ftp.UsePassive = True
      ftp.UseBinary = True
      Return ftp
    End Function

    ''' <summary>
    ''' Used for commands whose reply carries no data. The response is opened only to complete the
    ''' command and is closed at once; an error reply throws, and that becomes False.
    ''' </summary>
    Private Function Run(remotePath As String, method As String) As Boolean
      Try
        Using response = CType(Request(remotePath, method).GetResponse(), FtpWebResponse)
        End Using
        Return True
      Catch ex As Exception
        LastErrorMessage = ex.Message
        Return False
      End Try
    End Function

    Public Function FtpDelete(remotePath As String) As Boolean
      Return Run(remotePath, WebRequestMethods.Ftp.DeleteFile)
    End Function

    Public Function FtpDeleteDirectory(remotePath As String) As Boolean
      Return Run(remotePath, WebRequestMethods.Ftp.RemoveDirectory)
    End Function

    ''' <summary>
    ''' Creates the directory; one that already exists counts as created.
    ''' </summary>
    Public Function FtpCreateDirectory(remotePath As String) As Boolean
      ' When MKD fails, the directory is looked up in its parent's listing: "a/b/new/" checks for
      ' "new" in "a/b/", and "new" alone checks the current directory.
      If Run(remotePath, WebRequestMethods.Ftp.MakeDirectory) Then Return True
      Dim parent As String = remotePath.Replace("\", "/").TrimEnd("/"c)
      Dim name As String = parent.Substring(parent.LastIndexOf("/"c) + 1)
      parent = If(parent.Contains("/"), parent.Substring(0, parent.LastIndexOf("/"c) + 1), "")
      ' A parent that cannot be listed yields Nothing, which converts to False.
      Return ListDirectory(parent)?.Contains(name)
    End Function

    Public Function FtpFileExists(remotePath As String) As Boolean
      ' Any failure of the size request, not only a missing file, reports False.
      Return Run(remotePath, WebRequestMethods.Ftp.GetFileSize)
    End Function

    Public Function FtpRename(remotePath As String, newName As String) As Boolean
      Try
        Dim ftp = Request(remotePath, WebRequestMethods.Ftp.Rename)
        ' The server resolves newName itself; it does not go through Address, so CurrentDirectory
        ' is not added to it.
        ftp.RenameTo = newName
        Using response = CType(ftp.GetResponse(), FtpWebResponse)
        End Using
        Return True
      Catch ex As Exception
        LastErrorMessage = ex.Message
        Return False
      End Try
    End Function

    Public Function Upload(localPath As String, remotePath As String) As Boolean
      Try
        Dim ftp = Request(remotePath, WebRequestMethods.Ftp.UploadFile)
        ' The request stream must be closed before GetResponse, which is why this Using ends
        ' first; closing it completes the upload.
        Using source As FileStream = File.OpenRead(localPath), target As Stream = ftp.GetRequestStream()
          source.CopyTo(target)
        End Using
        Using response = CType(ftp.GetResponse(), FtpWebResponse)
        End Using
        Return True
      Catch ex As Exception
        LastErrorMessage = ex.Message
        Return False
      End Try
    End Function

    ''' <summary>
    ''' The whole file is held in memory and rewound to position 0; Nothing means failure.
    ''' </summary>
    Public Function DownloadToStream(remotePath As String) As MemoryStream
      Try
        Dim result As New MemoryStream
        Using response = CType(Request(remotePath, WebRequestMethods.Ftp.DownloadFile).GetResponse(), FtpWebResponse), source As Stream = response.GetResponseStream()
          source.CopyTo(result)
        End Using
        result.Position = 0
        Return result
      Catch ex As Exception
        LastErrorMessage = ex.Message
        Return Nothing
      End Try
    End Function

    Public Function Download(remotePath As String, localFile As FileInfo, overwrite As Boolean) As Boolean
      ' Checked before any transfer, so an existing file is left untouched; with overwrite it is
      ' replaced.
      If localFile.Exists AndAlso Not overwrite Then
        LastErrorMessage = $"{localFile.FullName} already exists"
        Return False
      End If
      Dim data As MemoryStream = DownloadToStream(remotePath)
      If data Is Nothing Then Return False
      ' The local folder is created when missing, and the file is written only after the full
      ' download has succeeded.
      Directory.CreateDirectory(localFile.DirectoryName)
      File.WriteAllBytes(localFile.FullName, data.ToArray)
      Return True
    End Function

    Public Function FileTimeStamp(remotePath As String) As DateTime
      Try
        Using response = CType(Request(remotePath, WebRequestMethods.Ftp.GetDateTimestamp).GetResponse(), FtpWebResponse)
          Return response.LastModified
        End Using
      Catch ex As Exception
        LastErrorMessage = ex.Message
        ' DateTime.MinValue marks failure, since the return type cannot be Nothing.
        Return DateTime.MinValue
      End Try
    End Function

    ''' <summary>
    ''' The names in a directory, or Nothing when it cannot be listed.
    ''' </summary>
    Public Function ListDirectory(remotePath As String) As List(Of String)
      Try
        Dim names As New List(Of String)
        Using response = CType(Request(remotePath, WebRequestMethods.Ftp.ListDirectory).GetResponse(), FtpWebResponse), reader As New StreamReader(response.GetResponseStream())
          Do While Not reader.EndOfStream
            Dim line As String = reader.ReadLine()
            ' Some servers return paths in the name listing, so only the part after the last slash
            ' is kept: "sub/a.txt" gives "a.txt".
            If Not String.IsNullOrWhiteSpace(line) Then names.Add(line.Substring(line.Replace("\", "/").LastIndexOf("/"c) + 1))
          Loop
        End Using
        Return names
      Catch ex As Exception
        LastErrorMessage = ex.Message
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' The entries of a directory with their type, read from a Unix-style detailed listing.
    ''' </summary>
    Public Function ListDirectoryDetail(remotePath As String) As List(Of FTPFileInfo)
      Dim entries As New List(Of FTPFileInfo)
      Try
        ' Unlike the other operations, a failure here is recorded and then rethrown, so callers
        ' such as ListDirectoryR receive the exception.
        Using response = CType(Request(remotePath, WebRequestMethods.Ftp.ListDirectoryDetails).GetResponse(), FtpWebResponse), reader As New StreamReader(response.GetResponseStream())
          Do While Not reader.EndOfStream
            Dim line As String = reader.ReadLine()
            ' Blank lines and the "total" summary line of a Unix listing carry no entry.
            If String.IsNullOrWhiteSpace(line) OrElse line.StartsWith("total ") Then Continue Do
            ' The line splits into at most nine parts, so the ninth keeps the rest of the line and
            ' a file name with spaces stays whole. The fifth part is the size column of a Unix
            ' listing.
            Dim parts As String() = line.Split(New Char() {" "c}, 9, StringSplitOptions.RemoveEmptyEntries)
            Dim entry As New FTPFileInfo With {
              .Filename = parts(parts.Length - 1),
              .FileType = If(line.StartsWith("d") OrElse line.Contains("<DIR>"), FTPFileInfo.DirectoryEntryTypes.Directory, FTPFileInfo.DirectoryEntryTypes.File)
            }
            ' Size stays 0 when the line has fewer than five parts or the fifth is not a number.
            If parts.Length >= 5 Then Long.TryParse(parts(4), entry.Size)
            ' The "." and ".." entries are dropped, so recursion never revisits a directory or
            ' climbs to its parent.
            If entry.Filename <> "." AndAlso entry.Filename <> ".." Then entries.Add(entry)
          Loop
        End Using
      Catch ex As Exception
        LastErrorMessage = ex.Message
        Throw
      End Try
      Return entries
    End Function

    ''' <summary>
    ''' The paths of every file under a directory and its subdirectories.
    ''' </summary>
    Public Function ListDirectoryR(remotePath As String) As List(Of String)
      Dim files As New List(Of String)
      ' A trailing slash is trimmed for building child paths, then added back for the listing
      ' request.
      Dim folder As String = remotePath.Replace("\", "/").TrimEnd("/"c)
      For Each entry In ListDirectoryDetail(folder & "/")
        Dim fullPath As String = $"{folder}/{entry.Filename}"
        If entry.FileType = FTPFileInfo.DirectoryEntryTypes.Directory Then
          ' The walk is depth-first: "/in" holding a.txt and a folder sub with b.txt gives
          ' "/in/a.txt" and "/in/sub/b.txt". A listing error anywhere ends the whole call with
          ' that exception.
          files.AddRange(ListDirectoryR(fullPath))
        Else
          files.Add(fullPath)
        End If
      Next
      Return files
    End Function

  End Class

End Namespace
