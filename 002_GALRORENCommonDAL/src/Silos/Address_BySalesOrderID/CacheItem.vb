' Cached lookup keyed by a nullable ClientID and SalesOrderID, layered on the framework cache
' item. The API matches cached entries on these two keys and sends them as the procedure's
' parameters.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient


Namespace Silos.Address_BySalesOrderID

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ClientID As Integer?
    Public Property SalesOrderID As Integer?

    ''' <summary>
    ''' Each read builds a new list of two Int input parameters in key order; a Nothing key is
    ''' passed to CreateParameter unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
          CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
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
      [ClientID] As Integer?,
      [SalesOrderID] As Integer?
      )
      Me.ClientID = [ClientID]
      Me.SalesOrderID = [SalesOrderID]
    End Sub
  End Class

End Namespace
