' Holds one cached result of the SalesOrder silo, adding an optional SalesOrderID to the shared
' framework cache entry and turning that value into the single stored-procedure parameter used to
' load it.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrder

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem
    Public Property SalesOrderID As Integer?

    ''' <summary>
    ''' Each read calls ParameterHelper.CreateParameter again and returns a new one-element list.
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
