' Cache entry for dispatch load status reads, which send the procedure no parameters.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DispatchLoadStatus
Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Getters "

  ''' <summary>
  ''' Returns a new empty list on each call, so changing it affects no other caller; LinqParameters
  ''' copies it.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim returnValue As New List(Of SqlParameter)
      Return returnValue
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim returnValue As New List(Of SqlParameter)
      returnValue.AddRange(SQLParameters)
      Return returnValue
    End Get
  End Property

  Public Sub New()

  End Sub

#End Region

End Class
End Namespace
