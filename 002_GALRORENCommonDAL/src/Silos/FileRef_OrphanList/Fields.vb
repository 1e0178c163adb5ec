' Column names of the orphan list result, kept as strings matching the member names.
Namespace Silos.FileRef_OrphanList
    Public Module Fields
        Public FILEREFID As String = "FILEREFID"
        Public FILESUBTYPEADMINNAME As String = "FILESUBTYPEADMINNAME"
        Public FILEEXTENSION As String = "FILEEXTENSION"
        Public FILENAME As String = "FILENAME"
    End Module
End Namespace
