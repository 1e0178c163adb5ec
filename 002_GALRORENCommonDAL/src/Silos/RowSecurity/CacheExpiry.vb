Namespace Silos.RowSecurity
    ''' <summary>
    ''' Holds no members; it is an empty type in this namespace.
    ''' </summary>
    Public Class CacheExpiry

#Region "Methods"


#End Region

    End Class
End Namespace
