' Cache entry for the status list. The procedure takes no parameters, so both lists are empty, and
' LinqParameters returns a separate copy of SQLParameters.
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetServiceItemStatus
    Public Class CacheItem : Inherits Framework.CacheItem
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter)()
            End Get
        End Property
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim p = New List(Of SqlParameter)()
                p.AddRange(SQLParameters)
                Return p
            End Get
        End Property
    End Class

End Namespace
