' Describes one cached lookup keyed by a single nullable AddressID, layered on the framework cache
' item, and turns that key into stored-procedure parameters.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient


Namespace Silos.Address

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property AddressID As Integer?

    ''' <summary>
    ''' Each read builds a new list and calls CreateParameter again, so callers get a fresh list
    ''' every time.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID)
                                              }
      End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Sub New()
    End Sub

    Sub New(
      [AddressID] As Integer?
      )
      Me.AddressID = [AddressID]
    End Sub
  End Class

End Namespace
