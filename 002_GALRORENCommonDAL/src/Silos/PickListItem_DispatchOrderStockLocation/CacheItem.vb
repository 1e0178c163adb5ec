' Carries the optional stock location name that keys the dispatch order stock location lookup, and
' turns it into the procedure's single VarChar input parameter.
Imports GALROREN.Common

Namespace Silos.PickListItem_DispatchOrderStockLocation
	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem
#Region " Properties "
		Public Property ItemStockLocationName As String
		''' <summary>
		''' Rebuilt on each read from the current name; LinqParameters wraps a further read of this
		''' property in its own list.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
			Get
				Dim lParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
				lParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ItemStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ItemStockLocationName))
				Return lParameters
			End Get
		End Property
		Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
			Get
				Dim lParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
				lParameters.AddRange(SQLParameters)
				Return lParameters
			End Get
		End Property
#End Region
#Region " Methods - Instance"
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal ItemStockLocationName As String)
			MyBase.New()
			Me.ItemStockLocationName = ItemStockLocationName
		End Sub

#End Region
	End Class
End Namespace
