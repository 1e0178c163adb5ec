' Holds the column names of the FileRef result set as string values, each equal to its member
' name, so callers can look up DataTable columns without literal strings. These are public module
' variables, not Const members.
Namespace Silos.FileRef
    Public Module Fields
        Public FILECHECKSUM As String = "FILECHECKSUM"
        Public FILEEXTENSION As String = "FILEEXTENSION"
        Public FILENAME As String = "FILENAME"
        Public FILEREFID As String = "FILEREFID"
        Public FILESIZETEXT As String = "FILESIZETEXT"
        Public FILESUBTYPEADMINNAME As String = "FILESUBTYPEADMINNAME"
        Public FILESUBTYPEID As String = "FILESUBTYPEID"
        Public CONTENTTYPE As String = "CONTENTTYPE"
        Public FILESIZEMB As String = "FILESIZEMB"
        Public CLIENTID As String = "CLIENTID"
        Public ISWEBACCESSIBLE As String = "ISWEBACCESSIBLE"
        Public ISWEBSERVICEACCESSIBLE As String = "ISWEBSERVICEACCESSIBLE"
        Public FILESTORAGENAME As String = "FILESTORAGENAME"
    End Module
End Namespace
