' Holds the destroyed date and stock location name of one destruction list fetch along with its
' cached rows, and turns them into the procedure's SqlParameters. The API matches requests against
' these two properties.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_DestructionList
  Public Class CacheExpiry
  End Class

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property DestroyedDate As Date?
    Public Property StockLocationName As String

    Public Sub New()

    End Sub

    Public Sub New(DestroyedDate As Date?,
                    StockLocationName As String)
      Me.DestroyedDate = DestroyedDate
      Me.StockLocationName = StockLocationName
    End Sub

    ''' <summary>
    ''' Builds a new list on each read, sending the date as a SQL date and the name as varchar.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
                  ParameterHelper.CreateParameter("DestroyedDate", SqlDbType.Date, ParameterDirection.Input, DestroyedDate),
                  ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName)
              }
      End Get
    End Property

    ''' <summary>
    ''' A separate list holding the same parameter objects as one read of SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim result As New List(Of SqlParameter)
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

  End Class

End Namespace
