' Cache item for remote server types, whose query takes no parameters: both parameter lists are
' built fresh and empty on each read.
Imports Microsoft.Data.SqlClient

Namespace Silos.RemoteServerType

Public Class CacheItem
	Inherits Framework.CacheItem

	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter)
		End Get
	End Property

	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim list As New List(Of SqlParameter)
			list.AddRange(SQLParameters)
			Return list
		End Get
	End Property

End Class

End Namespace
