' A cache entry keyed by a nullable location ID, which it exposes as the single Int input
' parameter of the procedure. The inherited members carry the cached table, timings and status
' that API.Get fills in.
Namespace Silos.StocktakeStockLocation_TempStockCageStockLocationID
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem


  Public Property StocktakeStockLocationID() As Integer? = Nothing

	''' <summary>
	''' Created fresh on each access; a Nothing ID is handed to CreateParameter unchanged.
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
	''' Wraps the SQLParameters items in a separate list, so changes to it never reach the entry.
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
