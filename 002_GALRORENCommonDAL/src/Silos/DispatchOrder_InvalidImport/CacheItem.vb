' Holds the single DispatchOrderID key for the InvalidImport cache; API.Get builds an item from
' it, matches cached items with ExactMatch on it, and sends it as the stored procedure's only
' parameter.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.DispatchOrder_InvalidImport

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    'Unique Key Fields 
    Public Property DispatchOrderID As Nullable(Of Integer)

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' Each read calls CreateParameter again and returns a new list, so a null DispatchOrderID
        ' is passed through as is.
        Return New List(Of SqlParameter) From {
         GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID)
      }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim p As New List(Of SqlParameter)
        p.AddRange(SQLParameters)
        Return p
      End Get
    End Property


    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(DispatchOrderID As Nullable(Of Integer))

      Me.DispatchOrderID = DispatchOrderID

    End Sub

  End Class

End Namespace
