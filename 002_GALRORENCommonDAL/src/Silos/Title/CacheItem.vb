' Supplies the Title query's parameter lists for the shared cache item. Both properties return a
' new, empty list on each read.
Imports Microsoft.Data.SqlClient

Namespace Silos.Title
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim params As New List(Of SqlParameter)

			Return params
		End Get
	End Property


	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim params As New List(Of SqlParameter)

			params.AddRange(SQLParameters)

			Return params

		End Get
	End Property

End Class
End Namespace
