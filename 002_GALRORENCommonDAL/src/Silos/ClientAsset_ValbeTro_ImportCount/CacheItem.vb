' Supplies this silo's procedure parameters, and there are none: SQLParameters builds a new empty
' list on every read, and LinqParameters returns a fresh copy of that empty list.
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientAsset_ValbeTro_ImportCount
Public Class CacheItem
    Inherits Framework.CacheItem

    'sql
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim prms As New List(Of SqlParameter)

            Return prms
        End Get
    End Property

    'linq
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim prms As New List(Of SqlParameter)
            prms.AddRange(SQLParameters)
            Return prms
        End Get
    End Property

#Region " Instance Methods "

#End Region

End Class
End Namespace
