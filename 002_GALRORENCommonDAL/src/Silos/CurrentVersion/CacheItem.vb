Imports Microsoft.Data

Namespace Silos.CurrentVersion
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Parameter Collections "

	''' <summary>
	''' Returns the sql parameters.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get

			' This proc takes no parameters, so the list is always empty.
			Dim parameters As New List(Of SqlClient.SqlParameter)

            Return parameters

		End Get
	End Property

	''' <summary>
	''' Returns the linq parameters by calling the SQLParameters property.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			' A copy, so adding to it never changes SQLParameters.
			Dim params As New List(Of SqlClient.SqlParameter)
			params.AddRange(Me.SQLParameters)
			Return params
		End Get
	End Property

#End Region 'Parameter Collections

End Class
End Namespace
