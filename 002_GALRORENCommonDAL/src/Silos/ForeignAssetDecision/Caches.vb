Imports Microsoft.Data

Namespace Silos.ForeignAssetDecision

	''' <summary>
	''' Column names expected in the decision result set.
	''' </summary>
	Public Module Fields

		Public FOREIGNASSETDECISIONID As String = "FOREIGNASSETDECISIONID"
		Public FOREIGNASSETDECISIONNAME As String = "FOREIGNASSETDECISIONNAME"
		Public ISOWNEDBYCONSIGNMENTCLIENT As String = "ISOWNEDBYCONSIGNMENTCLIENT"
		Public ISREPATRIATION As String = "ISREPATRIATION"
	End Module

	Public Class CacheItem
			Inherits Framework.CacheItem

		''' <summary>
		''' The list is empty, so the procedure is called without parameters and every item of this
		''' kind has the same key.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
			Get

				'Normally you would put the parameters for the stored procedure in here.
				'In the cache, this is what makes it unique from those of a different parameter value.

				Return New List(Of SqlClient.SqlParameter) From {
						}

			End Get
		End Property

		Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
			Get

				'Normally the LinqParameters should be the same as the SqlParameters

				Dim list As New List(Of SqlClient.SqlParameter)

				' Always empty here, so a check on LinqParameters.Count sees zero.
				list.AddRange(SQLParameters)
				Return list

			End Get
		End Property

	End Class

End Namespace
