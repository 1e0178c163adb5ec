' Cache entry for a query that takes no arguments. Both parameter lists are empty, so the stored
' procedure runs without parameters. With no filtering method, the API returns the cached entry as
' it is.
Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.PickListItemStatus

	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties"


#Region " SQL parameters section"
		''' <summary>
		''' Always empty, so the command gets no parameters.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
			Get
				Return _
				New List(Of SqlClient.SqlParameter)
			End Get
		End Property
#End Region

#Region " Linq parameters section"
		Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
			Get
				Dim d As New List(Of SqlClient.SqlParameter)
				d.AddRange(SQLParameters)
				Return d
			End Get
		End Property
#End Region

#End Region

#Region " Constructors"

		Public Sub New()

		End Sub

#End Region

#Region " Methods"

#End Region

	End Class

End Namespace
