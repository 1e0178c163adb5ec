' Holds one cached pick-list movement query, extending Framework.CacheItem with the nullable
' PickListID and turning it into stored-procedure parameters.
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocationMovement_PickListList
Public Class CacheItem
	Inherits Framework.CacheItem

#Region " Public Properties "

	Public Property PickListID As Integer?

#End Region

#Region " Constructors "


	Public Sub New(PickListID As Integer?)
		Me.PickListID = PickListID
	End Sub

	Public Sub New()

	End Sub

#End Region
#Region " Public Methods "

	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim params As New List(Of SqlParameter)
			' Each read builds a new list with one Int input named PickListID; a Nothing ID goes
			' to CreateParameter as it is.
			params.Add(DAL.Helpers.ParameterHelper.CreateParameter("PickListID", SqlDbType.Int, ParameterDirection.Input, PickListID))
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

#End Region

End Class
End Namespace
