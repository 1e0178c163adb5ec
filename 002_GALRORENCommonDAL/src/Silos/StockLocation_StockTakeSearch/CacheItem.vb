' Holds the three search values of a stock-take location lookup, alongside the cached result
' inherited from the framework CacheItem. API.Get compares these properties to find a cache hit.
' It reads SQLParameters to bind the same values to the stored procedure.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_StockTakeSearch

Public Class CacheItem

  Inherits GALROREN.Common.DAL.Framework.CacheItem

  Public Property ParentHandlingUnitStockLocationName As String
  Public Property StockLocationName As String
  Public Property StocktakeStockLocationID As Integer?

#Region " Parameters "
  ''' <summary>
  ''' Built anew on each read, so every caller gets its own list. The names match the procedure's
  ''' parameters, and Nothing values are handed to ParameterHelper as they are.
  ''' </summary>
  ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ParentHandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ParentHandlingUnitStockLocationName),
        ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName),
        ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID)}
    End Get
  End Property

  ''' <summary>
  ''' Returns a separate list holding the same parameters as SQLParameters.
  ''' </summary>
  ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim list As New List(Of SqlParameter)
      list.AddRange(SQLParameters)
      Return list
    End Get
  End Property
#End Region

  Sub New()
    MyBase.New()
  End Sub

  Sub New(ByVal ParentHandlingUnitStockLocationName As String, ByVal StockLocationName As String,
          ByVal StocktakeStockLocationID As Integer?)
    Me.New()
    Me.ParentHandlingUnitStockLocationName = ParentHandlingUnitStockLocationName
    Me.StockLocationName = StockLocationName
    Me.StocktakeStockLocationID = StocktakeStockLocationID
  End Sub

End Class

End Namespace
