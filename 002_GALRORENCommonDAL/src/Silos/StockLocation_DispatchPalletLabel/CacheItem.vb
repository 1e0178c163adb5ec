' Holds the StockLocationID filter for one cached label query on the shared framework cache item,
' and builds the stored procedure parameters that Get binds.
Imports Microsoft.Data

Namespace Silos.StockLocation_DispatchPalletLabel

Public Class CacheItem
	Inherits Framework.CacheItem
	
	Public Sub New()
	
	End Sub
	
	Public Sub New(StockLocationID As Integer?)
		Me.StockLocationID = StockLocationID
	End Sub

	Public Property StockLocationID As Integer?

	Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
	Get
		' Each read builds a new list, so Get's two reads give ci.Parameters and the command
		' separate lists.
		Return New List(Of SqlClient.SQLParameter) From {	Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID)}
	End Get
	End Property
	
	Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters As New List(Of SqlClient.SqlParameter) 
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property
	
End Class

End Namespace
