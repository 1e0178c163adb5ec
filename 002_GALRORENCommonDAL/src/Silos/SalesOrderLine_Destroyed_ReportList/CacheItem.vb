' Holds the SalesOrderID filter for the report cache and turns it into stored-procedure
' parameters; the parameterless constructor leaves it Nothing.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderLine_Destroyed_ReportList

	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

		Public Property SalesOrderID As Integer?

		Public Sub New

		End Sub

		Public Sub New(SalesOrderID As Integer?)
			Me.SalesOrderID = SalesOrderID
		End Sub

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				' A new list and parameter are built on each read, so each command gets its own
				' SqlParameter, which may belong to only one collection.
				Return New List(Of SqlParameter) From
				{
					Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property

	End Class

End Namespace
