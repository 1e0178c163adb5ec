' Adds the stock location name that filters the destruction list to the framework cache item and
' turns it into the procedure's input parameter. Both parameter properties build new parameter
' objects each time they are read.
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_OperativeDestructionList

	Public Class CacheItem
		Inherits Framework.CacheItem

		Public Property StockCageStockLocationName As String


		''' <summary>
		''' Leaves the name Nothing, which is what Get passes when called without an argument.
		''' </summary>
		Sub New()

		End Sub

		Sub New(StockCageStockLocationName As String)
			Me.StockCageStockLocationName = StockCageStockLocationName
		End Sub

		''' <summary>
		''' A new parameter on every read keeps each command from sharing a SqlParameter with
		''' another collection.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)

			Get
				Return New List(Of SqlClient.SqlParameter) From {
				GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.StockCageStockLocationName)
				}
			End Get

		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)

			Get
				Dim tmpLinqParameters As New List(Of SqlClient.SqlParameter)
				tmpLinqParameters.AddRange(Me.SQLParameters)
				Return tmpLinqParameters
			End Get

		End Property


	End Class

End Namespace
