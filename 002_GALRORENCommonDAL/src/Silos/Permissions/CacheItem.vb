' Holds one cached result of the permissions procedure, along with the optional user role it was
' fetched with. SQLParameters passes that role to the procedure. ApplyLinq gives each caller a
' separate copy of a cached entry, filtered in memory to the role the caller asked for.
Option Strict On
Option Explicit On
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Permissions
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

	Public Property UserRoleID As Integer?

	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter)(New SqlClient.SqlParameter() {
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

	Public Sub New(UserRoleID As Integer?)
		Me.UserRoleID = UserRoleID
	End Sub

	Public Function ApplyLinq(UserRoleID As Integer?) As CacheItem

		Dim outItem As New CacheItem(Me.UserRoleID)
		With outItem
			' The copy records the requested role, not the cached one, so it matches the rows kept
			' below.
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
					' For example, an entry cached with no role holds every role; ApplyLinq(5)
					' keeps only the rows whose USERROLEID is 5, and ApplyLinq(Nothing) keeps all
					' rows.
					filteredData = (From row In Me.MasterData Where True _
									AndAlso (outItem.UserRoleID Is Nothing OrElse outItem.UserRoleID = row.Field(Of Integer?)(Fields.USERROLEID))
											).Select(Function(row) row).ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for Permissions", ex)
				End Try
				If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
					.MasterData = filteredData.CopyToDataTable
				Else
					' When no row matches, Clone copies only the columns, so the caller gets an
					' empty table with the cached schema.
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
