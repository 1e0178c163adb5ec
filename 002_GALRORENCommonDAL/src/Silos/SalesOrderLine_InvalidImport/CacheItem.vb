' Carries the single SalesOrderID filter for the invalid-import query and turns it into the
' stored-procedure parameter.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_InvalidImport

Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem
  ' ReSharper disable InconsistentNaming
  Public Property SalesOrderID As Integer?

  ''' <summary>
  ''' A new list on each read, because a SqlParameter cannot be added to two commands.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)}
    End Get
  End Property
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim param As New List(Of SqlParameter)
      param.AddRange(SQLParameters)
      Return param
    End Get
  End Property


  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(SalesOrderID As Integer?)
    MyBase.New()
    Me.SalesOrderID = SalesOrderID
  End Sub


End Class

End Namespace
