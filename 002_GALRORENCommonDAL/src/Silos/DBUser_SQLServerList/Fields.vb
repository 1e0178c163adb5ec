Namespace Silos.DBUser_SQLServerList
    ''' <summary>
    ''' Column names in the procedure's result. ApplyLinq reads ISNOTSYSTEM when it filters rows.
    ''' </summary>
    Public Module Fields
        Public DBUSERID As String = "DBUSERID"
        Public ISNOTSYSTEM As String = "ISNOTSYSTEM"
        Public USERNAME As String = "USERNAME"
        Public ISALLPASSWORDRESETEMAILPENDING As String = "ISALLPASSWORDRESETEMAILPENDING"
    End Module
End Namespace
