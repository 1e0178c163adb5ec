Namespace Silos.DBProcData
    ''' <summary>
    ''' Column names of the DBProcData result set; each value is spelled as its member.
    ''' </summary>
    Public Module Fields
        Public CACHEEXPIRYMINS As String = "CACHEEXPIRYMINS"
        Public MAXROWS As String = "MAXROWS"
        Public PROCID As String = "PROCID"
        Public QUERYTIMEOUT As String = "QUERYTIMEOUT"
    End Module
End Namespace
