' Holds the lookup key for one pick list item and turns it into stored procedure parameters,
' inheriting the rest of its cache state from the framework CacheItem.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework

Namespace Silos.PickListItem
	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem
#Region " Properties "
		Public Property PickListItemID As Integer?
		''' <summary>
		''' Builds a new list on every read, with one Int input named PickListItemID taken from the
		''' current property value, so a changed key shows up in the next read.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
			Get
				Dim lParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
				lParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("PickListItemID", SqlDbType.Int, ParameterDirection.Input, PickListItemID))
				Return lParameters
			End Get
		End Property
		Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
			Get
				Dim lParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
				lParameters.AddRange(SQLParameters)
				Return lParameters
			End Get
		End Property
#End Region
#Region " Methods - Instance"
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal PickListItemID As Integer?)
			MyBase.New()
			Me.PickListItemID = PickListItemID
		End Sub
#End Region
	End Class
End Namespace
