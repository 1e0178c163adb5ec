' Module-level string fields, each holding its own upper-case name, for code that refers to
' ServiceContractFile fields by name.
Namespace Silos.ServiceContractFile
    Public Module Fields
        Public FILEREFID As String = "FILEREFID"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
        Public SERVICECONTRACTFILEID As String = "SERVICECONTRACTFILEID"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public FILEREFFULLNAME As String = "FILEREFFULLNAME"

    End Module
End Namespace
