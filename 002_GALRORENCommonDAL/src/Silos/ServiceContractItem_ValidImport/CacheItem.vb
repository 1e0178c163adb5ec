' Holds the ServiceContractID filter for a valid-import cache item and turns it into one Int input
' parameter named ServiceContractID for the stored procedure call.
Imports Microsoft.Data.SqlClient
Imports System.Linq
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContractItem_ValidImport

	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem


		' Filters as Nullable types
		Public Property ServiceContractID As Integer?


		''' <summary>
		''' Builds a new list on every read, so the parameter value always follows the current
		''' ServiceContractID.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get

				Return New List(Of SqlParameter) From {
				ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID)
			}


			End Get
		End Property


		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim fieldList As List(Of SqlParameter) = New List(Of SqlParameter)
				fieldList.AddRange(SQLParameters)
				Return fieldList
			End Get
		End Property


		''' <summary>
		''' The parameterless constructor leaves ServiceContractID as Nothing.
		''' </summary>
		Public Sub New()
		End Sub

		Public Sub New(ServiceContractID As Integer?)
			Me.ServiceContractID = ServiceContractID
		End Sub


	End Class

End Namespace
