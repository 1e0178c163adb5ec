' Extends the framework cache item with this silo's stored procedure parameter lists.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_Validate
Public Class CacheItem
	Inherits Framework.CacheItem

	''' <summary>
	''' Builds a new empty list on every read, so callers never share one instance; LinqParameters
	''' copies the same empty set.
	''' </summary>
	Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)

			Return parameters
		End Get
	End Property

	Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)

			parameters.AddRange(SQLParameters)

			Return parameters
		End Get
	End Property

End Class
End Namespace
