' Cached result item for dispatch order priority. SQLParameters hides the base member and returns
' a new empty list on each read, so the procedure runs without parameters. LinqParameters returns
' a copy of that list.
Namespace Silos.DispatchOrderPriority
  Public Class CacheItem
    Inherits Framework.CacheItem
    Public Sub New()

    End Sub
    Public Overloads ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        SQLParameters = New List(Of Microsoft.Data.SqlClient.SqlParameter)
      End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        LinqParameters = New List(Of Microsoft.Data.SqlClient.SqlParameter)
        LinqParameters.AddRange(SQLParameters)
      End Get
    End Property
  End Class
End Namespace
