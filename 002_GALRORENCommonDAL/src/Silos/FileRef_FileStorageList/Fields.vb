' Column names returned by the file storage list procedure, as strings.
Namespace Silos.FileRef_FileStorageList
    Public Module Fields
        Public FILEREFID As String = "FILEREFID"
        Public FILESTORAGENAME As String = "FILESTORAGENAME"
    End Module
End Namespace
