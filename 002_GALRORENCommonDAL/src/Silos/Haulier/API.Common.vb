' Holds the column names of haulier result tables, which CacheItem uses to read values from
' DataRow objects.
Namespace Silos.Haulier

    Public Module Fields
        Public HAULIERID As String = "HAULIERID"
        Public HAULIERNAME As String = "HAULIERNAME"
        Public HAULIERTYPEID As String = "HAULIERTYPEID"
        Public ISACTIVE As String = "ISACTIVE"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    End Module

End Namespace
