' Column-name constants for dispatch order file rows, each value matching its own name.
Namespace Silos.DispatchOrderFile
  Public Module Fields
    Public DISPATCHORDERFILEID As String = "DISPATCHORDERFILEID"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public FILEREFID As String = "FILEREFID"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
  End Module
End Namespace
