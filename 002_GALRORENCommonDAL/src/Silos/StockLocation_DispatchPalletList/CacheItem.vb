' Holds the seven filter values of one cached dispatch pallet list query on the shared framework
' cache item. Get builds one from its arguments, compares these properties with cached items
' through ExactMatch to reuse a result, and otherwise binds SQLParameters to the stored procedure.
Imports Microsoft.Data

Namespace Silos.StockLocation_DispatchPalletList

Partial Public Class CacheItem
	Inherits Framework.CacheItem
	
	Public Sub New()
	
	End Sub
	
	''' <summary>
	''' Keeps nulls as given, because when a cached result was not capped, Get treats a null filter
	''' on that cached item as matching any requested value.
	''' </summary>
	Public Sub New(DispatchPalletStockLocationName As String, LocationID As Integer?, DispatchOrderID As Integer?, DispatchLoadID As Integer?, DispatchToClientID As Integer?, StockLocationStockLocationID As Integer?, FilterStockLocationStatusID As Integer?)
		Me.DispatchPalletStockLocationName = DispatchPalletStockLocationName
		Me.LocationID = LocationID
		Me.DispatchOrderID = DispatchOrderID
		Me.DispatchLoadID = DispatchLoadID
		Me.DispatchToClientID = DispatchToClientID
		Me.StockLocationStockLocationID = StockLocationStockLocationID
		Me.FilterStockLocationStatusID = FilterStockLocationStatusID
	End Sub

	Public Property DispatchPalletStockLocationName As String
	Public Property LocationID As Integer?
	Public Property DispatchOrderID As Integer?
	Public Property DispatchLoadID As Integer?
	Public Property DispatchToClientID As Integer?
	Public Property StockLocationStockLocationID As Integer?
	''' <summary>
	''' Unlike the other filters, Get needs an exact match on this one in both branches, and it is
	''' not passed to ApplyLinq.
	''' </summary>
	Public Property FilterStockLocationStatusID As Integer?

	Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
	Get
		' Names and order follow the constructor, with the name sent as NVarChar and each ID as
		' Int.
		Return New List(Of SqlClient.SQLParameter) From {	Helpers.ParameterHelper.CreateParameter("DispatchPalletStockLocationName", SqlDbType.NVarChar, ParameterDirection.Input, DispatchPalletStockLocationName),
										Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
										Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID),
										Helpers.ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID),
										Helpers.ParameterHelper.CreateParameter("DispatchToClientID", SqlDbType.Int, ParameterDirection.Input, DispatchToClientID),
										Helpers.ParameterHelper.CreateParameter("StockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationStockLocationID),
										Helpers.ParameterHelper.CreateParameter("FilterStockLocationStatusID", SqlDbType.Int, ParameterDirection.Input, FilterStockLocationStatusID)}
	End Get
	End Property
	
	''' <summary>
	''' Returns the same seven parameters as SQLParameters, copied into a separate list.
	''' </summary>
	Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters As New List(Of SqlClient.SqlParameter) 
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property
	
End Class

End Namespace
