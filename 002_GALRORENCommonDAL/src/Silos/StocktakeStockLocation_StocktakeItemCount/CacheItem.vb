' A cache entry keyed by a nullable location ID, which it turns into the procedure's single Int
' input parameter. The inherited members hold the data, timing and status that API.Get sets and
' reads.
Namespace Silos.StocktakeStockLocation_StocktakeItemCount
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem


  Public Property StocktakeStockLocationID() As Integer? = Nothing

	''' <summary>
	''' Built anew on each read; a Nothing ID is passed to CreateParameter as the value.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)() From {
			  Helpers.ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID)
			}
			Return params
		End Get
	End Property

	''' <summary>
	''' Returns the SQLParameters items in a separate list, so adding to it leaves the entry
	''' unchanged.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
			params.AddRange(SQLParameters)
			Return params
		End Get
	End Property

	Public Sub New()

	End Sub

	Public Sub New(StocktakeStockLocationID As Integer?)
		Me.StocktakeStockLocationID = StocktakeStockLocationID
	End Sub

End Class
End Namespace
