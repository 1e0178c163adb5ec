Namespace Silos.RowSecurity
    ''' <summary>
    ''' Each member holds its own name as text, giving shared string keys for these row security
    ''' fields.
    ''' </summary>
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"

        Public DBUSERID As String = "DBUSERID"

        Public ISFULLACCESS As String = "ISFULLACCESS"

        Public ISNOTACCESSDENIED As String = "ISNOTACCESSDENIED"

        Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"

    End Module
End Namespace
