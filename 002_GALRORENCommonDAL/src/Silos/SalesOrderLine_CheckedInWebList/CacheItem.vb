' Holds the two request criteria for a checked-in web list lookup on top of the shared cache item
' base, and turns them into stored procedure input parameters. LinqParameters returns a separate
' list with the same parameters.
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_CheckedInWebList
Public Class CacheItem
	Inherits DAL.Framework.CacheItem

	Public Property DeliveryPalletStockLocationName As String
	Public Property WebUID As Integer?

	''' <summary>
	''' Built anew on each read from the current values. A Nothing criterion is passed to
	''' CreateParameter as it stands.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter)({
				DAL.Helpers.ParameterHelper.CreateParameter("DeliveryPalletStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, DeliveryPalletStockLocationName),
				DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID)
			})
		End Get
	End Property
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim l = New List(Of SqlClient.SqlParameter)
			l.AddRange(SQLParameters)
			Return l
		End Get
	End Property

	Public Sub New()

	End Sub

	Public Sub New(
		ByVal DeliveryPalletStockLocationName As String,
		ByVal WebUID As Integer?
	)
		Me.DeliveryPalletStockLocationName = DeliveryPalletStockLocationName
		Me.WebUID = WebUID
	End Sub


End Class
End Namespace
