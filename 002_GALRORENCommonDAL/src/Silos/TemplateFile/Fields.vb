' Column names used to read template-file rows, such as TEMPLATEFILEID in ApplyLinq's filter; as
' Public fields they can be reassigned.
Namespace Silos.TemplateFile
Public Module Fields
    Public FILEREFID As String = "FILEREFID"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public TEMPLATEDESC As String = "TEMPLATEDESC"
    Public TEMPLATEFILEID As String = "TEMPLATEFILEID"
    Public TEMPLATENAME As String = "TEMPLATENAME"
    Public FILENAME As String = "FILENAME"
    Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
    Public ADDEDTEXT As String = "ADDEDTEXT"
End Module
End Namespace
