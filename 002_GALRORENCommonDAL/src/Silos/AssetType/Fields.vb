' Column names used to read asset-type result rows, for example ASSETTYPEID in the
' CacheItem.ApplyLinq filter. They are public mutable fields rather than constants, so reassigning
' one changes every lookup that uses it.
Namespace Silos.AssetType

    Public Module Fields

        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public HASMODULESERIALNO As String = "HASMODULESERIALNO"
        Public ADDEDTEXT As String = "ADDEDTEXT"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
        Public ISNOTSYSTEM As String = "ISNOTSYSTEM"
        Public ASSETTYPEREF As String = "ASSETTYPEREF"
        Public EWCCODE As String = "EWCCODE"
        Public ISCHECKINPHOTOREQ As String = "ISCHECKINPHOTOREQ"
        Public HASSIM As String = "HASSIM"
        Public HASSMARTMETERGROUP As String = "HASSMARTMETERGROUP"
        Public ISREVERSEREPAIR As String = "ISREVERSEREPAIR"
        Public ISGASREGULATOR As String = "ISGASREGULATOR"

    End Module

End Namespace
