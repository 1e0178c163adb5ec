' Cache item for the update-script query, which takes no parameters. SQLParameters and
' LinqParameters each return a new empty list on every call, so API adds no command parameters.
Imports Microsoft.Data

Namespace Silos.RemoteServer_UpdateScript
Public Class CacheItem
  Inherits Framework.CacheItem

  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim retVal As New List(Of SqlClient.SqlParameter)
      Return retVal
    End Get
  End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim retVal As New List(Of SqlClient.SqlParameter)
        retVal.AddRange(SQLParameters)
        Return retVal
      End Get
    End Property

    Public Sub New()
    End Sub
End Class
End Namespace
