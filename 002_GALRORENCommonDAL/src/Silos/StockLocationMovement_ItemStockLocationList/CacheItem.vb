' Holds the single input, ItemStockLocationID, for the cached item-list query and turns it into
' the Int stored-procedure parameter. Cache state comes from the framework base class.
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace Silos.StockLocationMovement_ItemStockLocationList
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Input Parameters "
	Public Property ItemStockLocationID As Integer?

	''' <summary>
	''' Built anew on each read, so every caller gets its own SqlParameter objects.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim params As New List(Of SqlParameter) From {
				GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ItemStockLocationID", SqlDbType.Int, ParameterDirection.Input, ItemStockLocationID)}
			Return params
		End Get
	End Property
#End Region

#Region " Linq Parameters Only By Reference - do not set or change "

	''' <summary>
	''' Copies SQLParameters into another new list holding the objects that read created.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get

			Dim params As New List(Of SqlParameter)
				params.AddRange(Me.SQLParameters)
			Return params

		End Get
	End Property
#End Region

#Region " Constructor "
	Public Sub New()
		MyBase.New()
	End Sub
	Public Sub New(ItemStockLocationID As Integer?)

		Me.ItemStockLocationID = ItemStockLocationID
	End Sub


#End Region


End Class
End Namespace
