Namespace Silos.ServiceItemType
    ''' <summary>
    ''' Column names of the ServiceItemType result set; each value is spelled as its member.
    ''' </summary>
    Public Module Fields
        Public CANHAVESOFTWARECODE As String = "CANHAVESOFTWARECODE"
        Public CANHAVETESTRESULTDIFF As String = "CANHAVETESTRESULTDIFF"
        Public ISCLEANINGCHECK As String = "ISCLEANINGCHECK"
        Public ISFUNCTIONALTEST As String = "ISFUNCTIONALTEST"
        Public SERVICEITEMTYPEID As String = "SERVICEITEMTYPEID"
        Public SERVICEITEMTYPENAME As String = "SERVICEITEMTYPENAME"
    End Module
End Namespace
