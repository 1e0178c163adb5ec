' Cached result entry for the SalesOrder_Add silo, extending the framework cache entry with the
' optional SalesOrderID that both identifies the entry and supplies its only stored-procedure
' parameter.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrder_Add

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem
    Public Property SalesOrderID As Integer?

    ''' <summary>
    ''' Rebuilt on every read, so API.Get receives a new list each time it reads this property.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From
        {
          ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
        }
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

    Public Sub New(SalesOrderID As Integer?)
      Me.SalesOrderID = SalesOrderID
    End Sub

  End Class

End Namespace
