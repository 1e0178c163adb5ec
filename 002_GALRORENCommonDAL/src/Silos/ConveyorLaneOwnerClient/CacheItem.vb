' Extends the framework cache item for this area; both parameter properties return new empty
' lists, so the lane owner client query takes no parameters.
Imports Microsoft.Data

Namespace Silos.ConveyorLaneOwnerClient
Public Class CacheItem
  Inherits Framework.CacheItem
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter)()
    End Get
  End Property
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim result As New List(Of SqlClient.SqlParameter)
      result.AddRange(SQLParameters)
      Return result
    End Get
  End Property
End Class
End Namespace
