' Supplies the DayOfWeek cache item on the framework base; SQLParameters yields a new empty list
' per read, and LinqParameters copies that, so it is empty too.
Imports Microsoft.Data.SqlClient


Namespace Silos.DayOfWeek
Public Class CacheItem
    Inherits Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            Return params
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

End Class
End Namespace
