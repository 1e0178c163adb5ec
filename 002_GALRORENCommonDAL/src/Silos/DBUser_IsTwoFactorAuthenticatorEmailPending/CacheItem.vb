' Describes one cached result of a query with no inputs: both parameter lists are always empty, so
' API.Get reuses the newest unexpired item without filtering.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DBUser_IsTwoFactorAuthenticatorEmailPending
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem


  
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter)
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim params As New List(Of SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  Public Sub New()
  End Sub

End Class
End Namespace
