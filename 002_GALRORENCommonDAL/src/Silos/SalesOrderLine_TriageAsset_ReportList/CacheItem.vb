Imports Microsoft.Data

Namespace Silos.SalesOrderLine_TriageAsset_ReportList

    Public Class CacheExpiry

    End Class

	''' <summary>
	''' One cache entry: the SalesOrderID filter and its fetched table.
	''' </summary>
	Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties (SQL Params)"
        Property SalesOrderID As Integer?
		''' <summary>
		''' New list on each read, since one SqlParameter cannot sit in two commands' collections.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From _
				{ _
					GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderID) _
				}
			End Get
		End Property
		''' <summary>
		''' Holds the same single parameter as SQLParameters.
		''' </summary>
		Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
			Get
				Dim Result As New List(Of SqlClient.SqlParameter)
				Result.AddRange(Me.SQLParameters)
				Return Result
				'Here you can add any parameters NOT required for the SQL call (to speed up performance) but ARE required for the Linq filtering.
			End Get
		End Property

#End Region

#Region " Constructors "
		Public Sub New()

		End Sub
		Public Sub New( _
			ByVal SalesOrderID As Integer?)

			Me.SalesOrderID = SalesOrderID
		End Sub
#End Region


	End Class

End Namespace
