' Column names of nominal code rows as string fields; CacheItem.ApplyLinq filters cached rows on
' ISACTIVE.
Namespace Silos.NominalCode

  Public Module Fields

    Public ISACTIVE As String = "ISACTIVE"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public NOMINALCODE As String = "NOMINALCODE"
    Public NOMINALCODEID As String = "NOMINALCODEID"
    Public NOMINALNAME As String = "NOMINALNAME"
    Public NOMINALFULLNAME As String = "NOMINALFULLNAME"

  End Module

End Namespace
