Imports System.IO
Imports Azure.Storage
Imports Azure.Storage.Blobs
Imports Azure.Storage.Blobs.Models
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Helpers

  ''' <summary>
  ''' Uploads, downloads, lists and deletes files in the blob container of a RemoteServer row
  ''' (BlobStorage, 5, unless another is given). The row holds the service address (SERVERNAME),
  ''' the account name (USERNAME), its key (LOGINPASSWORD) and the container (ROOTFOLDER).
  ''' </summary>
  Public Class BlobStorageHelper

    ''' <summary>
    ''' One metadata pair stored with an uploaded blob, e.g. FileSubType.
    ''' </summary>
    Public Class MetadataItem
      Public Sub New(key As String, value As String)
        Me.Key = key
        Me.Value = value
      End Sub
      Public Property Key As String
      Public Property Value As String
    End Class

    Private ReadOnly _remoteServerID As Integer
    Private _containerName As String
    Private _container As BlobContainerClient

    Public Sub New(Optional remoteServerID As Integer = DAL.Constants.Enums.RemoteServer.BlobStorage, Optional containerName As String = Nothing)
      _remoteServerID = remoteServerID
      _containerName = containerName
    End Sub

    ''' <summary>
    ''' Connects to the container and creates it when it does not exist yet.
    ''' </summary>
    Public Function Initialise(Optional addInfo As Action(Of String) = Nothing) As JobHelperResult
      Try
        Dim server = APSV.DataLayer.RemoteServer.Get(_remoteServerID, Nothing)
        If Not server.Success Then Return New JobHelperResult(server)
        If Not server.IsSingleRow Then Return New JobHelperResult(server, isSingleRowDataError:=True)
        Dim row As DataRow = server.Data.Rows(0)
        If _containerName Is Nothing Then _containerName = row.Field(Of String)(DAL.Silos.RemoteServer.Fields.ROOTFOLDER)
        Dim serviceUri As New Uri(row.Field(Of String)(DAL.Silos.RemoteServer.Fields.SERVERNAME))
        Dim credential As New StorageSharedKeyCredential(row.Field(Of String)(DAL.Silos.RemoteServer.Fields.USERNAME), row.Field(Of String)(DAL.Silos.RemoteServer.Fields.LOGINPASSWORD))
        _container = New BlobServiceClient(serviceUri, credential).GetBlobContainerClient(_containerName.ToLowerInvariant)
        _container.CreateIfNotExists()
        addInfo?.Invoke($"Connected to blob container {_containerName}")
        Return New JobHelperResult()
      Catch ex As Exception
        _container = Nothing
        Return New JobHelperResult(ex, "Blob storage")
      End Try
    End Function

    Private Function EnsureInitialised() As JobHelperResult
      If _container IsNot Nothing Then Return New JobHelperResult()
      Return Initialise()
    End Function

    ''' <summary>
    ''' Uploads a file under the given blob name, replacing any blob of that name.
    ''' </summary>
    Public Function UploadFile(blobName As String, sourceFilePath As String, Optional contentType As String = Nothing,
                               Optional metadata As List(Of MetadataItem) = Nothing, Optional deleteSourceFile As Boolean = False,
                               Optional addInfo As Action(Of String) = Nothing) As JobHelperResult
      Dim init = EnsureInitialised()
      If init.IsCriticalError Then Return init
      Try
        Dim blob = _container.GetBlobClient(blobName)
        Using stream As FileStream = File.OpenRead(sourceFilePath)
          Dim options As New BlobUploadOptions
          If contentType IsNot Nothing Then options.HttpHeaders = New BlobHttpHeaders With {.ContentType = contentType}
          If metadata IsNot Nothing Then options.Metadata = metadata.ToDictionary(Function(m) m.Key, Function(m) m.Value)
          blob.Upload(stream, options)
        End Using
        If deleteSourceFile Then File.Delete(sourceFilePath)
        addInfo?.Invoke($"Uploaded {Path.GetFileName(sourceFilePath)} as {blobName}")
        Return New JobHelperResult(information:=blobName)
      Catch ex As Exception
        Return New JobHelperResult(ex, $"Uploading {blobName}")
      End Try
    End Function

    ''' <summary>
    ''' Downloads a blob to destinationFolder (the temp folder when Nothing) as fileName plus
    ''' extension; Information holds the full path of the written file.
    ''' </summary>
    Public Function DownloadFile(fileStorageName As String, fileName As String, fileExtension As String,
                                 Optional destinationFolder As String = Nothing, Optional addInfo As Action(Of String) = Nothing) As JobHelperResult
      Dim init = EnsureInitialised()
      If init.IsCriticalError Then Return init
      Try
        Dim folder As String = If(destinationFolder, Path.GetTempPath())
        Directory.CreateDirectory(folder)
        Dim extension As String = If(fileExtension, "")
        If extension <> "" AndAlso Not extension.StartsWith(".") Then extension = "." & extension
        Dim targetPath As String = Path.Combine(folder, If(fileName, fileStorageName) & If(If(fileName, "").EndsWith(extension, StringComparison.OrdinalIgnoreCase), "", extension))
        _container.GetBlobClient(fileStorageName).DownloadTo(targetPath)
        addInfo?.Invoke($"Downloaded {fileStorageName} to {targetPath}")
        Return New JobHelperResult(information:=targetPath)
      Catch ex As Exception
        Return New JobHelperResult(ex, $"Downloading {fileStorageName}")
      End Try
    End Function

    ''' <summary>
    ''' Reads a blob into a memory stream positioned at its start.
    ''' </summary>
    Public Function DownloadMemoryStream(fileStorageName As String) As Tuple(Of JobHelperResult, MemoryStream)
      Dim init = EnsureInitialised()
      If init.IsCriticalError Then Return Tuple.Create(init, CType(Nothing, MemoryStream))
      Try
        Dim stream As New MemoryStream
        _container.GetBlobClient(fileStorageName).DownloadTo(stream)
        stream.Position = 0
        Return Tuple.Create(New JobHelperResult(), stream)
      Catch ex As Exception
        Return Tuple.Create(New JobHelperResult(ex, $"Downloading {fileStorageName}"), CType(Nothing, MemoryStream))
      End Try
    End Function

    Public Function DeleteFile(fileStorageName As String) As JobHelperResult
      Dim init = EnsureInitialised()
      If init.IsCriticalError Then Return init
      Try
        _container.DeleteBlobIfExists(fileStorageName)
        Return New JobHelperResult()
      Catch ex As Exception
        Return New JobHelperResult(ex, $"Deleting {fileStorageName}")
      End Try
    End Function

    ''' <summary>
    ''' The names of every blob in the container.
    ''' </summary>
    Public Function GetBlobList() As Tuple(Of JobHelperResult, List(Of String))
      Dim init = EnsureInitialised()
      If init.IsCriticalError Then Return Tuple.Create(init, New List(Of String))
      Try
        Dim names As List(Of String) = _container.GetBlobs().Select(Function(b) b.Name).ToList()
        Return Tuple.Create(New JobHelperResult(), names)
      Catch ex As Exception
        Return Tuple.Create(New JobHelperResult(ex, "Listing blobs"), New List(Of String))
      End Try
    End Function

  End Class

End Namespace
