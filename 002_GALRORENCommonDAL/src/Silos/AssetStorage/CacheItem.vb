' Cache key for asset storage data, built around a nullable sales order line ID that is exposed as
' a one-item SQL parameter list, which LinqParameters copies into a new list.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.AssetStorage
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem
  Public Property SalesOrderLineID As Integer?
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      ' Built anew on every read, so it always reflects the current SalesOrderLineID.
      Return New List(Of SqlParameter) From {
      ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID)
      }
    End Get
  End Property
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim data As New List(Of SqlParameter)
      data.AddRange(SQLParameters)
      Return data
    End Get
  End Property
  Sub New()
  End Sub
  Sub New(SalesOrderLineID As Integer?)
    Me.SalesOrderLineID = SalesOrderLineID
  End Sub
End Class
End Namespace
