' Holds one cached result of the web permissions procedure, together with the database user and
' role it was fetched with. SQLParameters sends both values to the procedure, but ApplyLinq
' filters the cached rows in memory by role only. The user stays as cached, because the
' Permissions_Web API reuses an entry only when its user matches the request exactly.
Option Strict On
Option Explicit On
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Permissions_Web
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

	Public Property DBUserID As Integer?
	Public Property UserRoleID As Integer?

	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter)(New SqlClient.SqlParameter() {
					ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID),
					ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID)
			})
		End Get
	End Property

	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim sl As New List(Of SqlClient.SqlParameter)
			sl.AddRange(SQLParameters)
			Return sl
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(DBUserID As Integer?, UserRoleID As Integer?)
		Me.DBUserID = DBUserID
		Me.UserRoleID = UserRoleID
	End Sub

	Public Function ApplyLinq(UserRoleID As Integer?) As CacheItem

		Dim outItem As New CacheItem(Me.DBUserID, Me.UserRoleID)
		With outItem
			' DBUserID is carried over from the cached entry, while the role is replaced by the
			' caller's argument.
			.UserRoleID = UserRoleID
			.CacheItemID = Me.CacheItemID
			.CacheExpiryMins = Me.CacheExpiryMins
			.ExpiryDateTime = Me.ExpiryDateTime
			.ProcName = Me.ProcName
			.RootName = Me.RootName
			.RootDisplayName = Me.RootDisplayName
			.IsMaxRows = Me.IsMaxRows

			If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
				Dim filteredData As IEnumerable(Of DataRow)
				Try
					' For example, an entry fetched for user 7 with no role holds all of that
					' user's roles; ApplyLinq(3) keeps the rows whose USERROLEID is 3.
					filteredData = (From row In Me.MasterData Where True _
									AndAlso (outItem.UserRoleID Is Nothing OrElse outItem.UserRoleID = row.Field(Of Integer?)(Fields.USERROLEID))
											).Select(Function(row) row).ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for Permissions_Web", ex)
				End Try
				If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
					.MasterData = filteredData.CopyToDataTable
				Else
					' When no row matches, Clone keeps only the columns, giving an empty table
					' with the cached schema instead of calling CopyToDataTable on an empty
					' sequence.
					.MasterData = Me.MasterData.Clone
				End If
			Else
				.MasterData = Me.MasterData.Copy
			End If

		End With

		Return outItem
	End Function

End Class
End Namespace
