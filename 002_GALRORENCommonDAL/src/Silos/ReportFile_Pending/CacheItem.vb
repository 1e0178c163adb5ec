' Extends the framework cache item for pending report files; the procedure takes no parameters, so
' both parameter lists come back empty as new lists on each call.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.ReportFile_Pending

	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				Dim result As New List(Of SqlParameter)
				Return result
			End Get
		End Property

		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim result As New List(Of SqlParameter)
				result.AddRange(SQLParameters)
				Return result
			End Get

		End Property

	End Class

End Namespace
