' Gives this silo's cache item an empty parameter set: SQLParameters builds a new empty list on
' each read and LinqParameters returns a copy.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DBWebCacheExpiry

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Shadows, so only references typed as this class get the empty list.
        ''' </summary>
        Public Shadows ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter)
            End Get
        End Property

        Public Shadows ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim tempList As New List(Of SqlClient.SqlParameter)
                tempList.AddRange(SQLParameters)
                Return tempList
            End Get
        End Property

    End Class

End Namespace
