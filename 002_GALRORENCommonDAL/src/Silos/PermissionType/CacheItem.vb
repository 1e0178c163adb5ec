' Cache entry for permission-type query results, holding the two filter values. The API builds one
' from the request's filters, sends its SQLParameters to the stored procedure and keeps the filled
' table as MasterData. It then calls ApplyLinq on the cached entry, which returns a filtered copy,
' so the cached table itself is not handed out.
Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.PermissionType

	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties"

		Public Property IsNotReadOnly() As Boolean
		Public Property PermissionTypeID() As Integer?

#Region " SQL parameters section"
		''' <summary>
		''' Builds a new list on each read. The API reads this twice and attaches one list to a
		''' command, and a SqlParameter cannot belong to two collections.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
			Get
				Return _
				New List(Of SqlClient.SqlParameter) From _
				{ _
					ParameterHelper.CreateParameter("IsNotReadOnly", SqlDbType.Bit, ParameterDirection.Input _
					, IsNotReadOnly _
					) _
					, ParameterHelper.CreateParameter("PermissionTypeID", SqlDbType.Int, ParameterDirection.Input _
					, PermissionTypeID _
					) _
				}
			End Get
		End Property
#End Region

#Region " Linq parameters section"
		Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
			Get
				Dim d As New List(Of SqlClient.SqlParameter)
				d.AddRange(SQLParameters)
				Return d
			End Get
		End Property
#End Region

#End Region

#Region " Constructors"

		Public Sub New()

		End Sub

		Public Sub New( _
		ByVal IsNotReadOnly As Boolean _
		, ByVal PermissionTypeID As Integer? _
		)
			Me.IsNotReadOnly = IsNotReadOnly
			Me.PermissionTypeID = PermissionTypeID
		End Sub

#End Region

#Region " Methods"

		''' <summary>
		''' This function filters the cache using a Linq request and the parameters, then returns a filtered cache item object
		''' </summary>
		Public Function ApplyLinq( _
		ByVal IsNotReadOnly As Boolean _
		, ByVal PermissionTypeID As Integer? _
		) As CacheItem
			Dim ci As New CacheItem(Me.IsNotReadOnly _
			, Me.PermissionTypeID _
			)
			' The caller's filter values replace the entry's own, so a broader cached fetch is
			' narrowed to this request's criteria.
			ci.IsNotReadOnly = IsNotReadOnly
			ci.PermissionTypeID = PermissionTypeID
			ci.CacheItemID = CacheItemID
			ci.CacheExpiryMins = CacheExpiryMins
			ci.ExpiryDateTime = ExpiryDateTime
			ci.ProcName = ProcName
			ci.RootName = RootName
			ci.RootDisplayName = RootDisplayName
			ci.IsMaxRows = IsMaxRows
			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				'Only apply the filters if there are values to filter on
				Dim rows As IEnumerable(Of DataRow)
				Try
					' A False IsNotReadOnly keeps every row, while True keeps only rows whose
					' ISNOTREADONLY is true. For example, a request of (True, 5) keeps rows with
					' ISNOTREADONLY true and PERMISSIONTYPEID 5. A Nothing ID skips the ID test.
					rows = (From row In MasterData.AsEnumerable _
					Where (Not ci.IsNotReadOnly OrElse (ci.IsNotReadOnly AndAlso row.Field(Of Boolean)(Fields.ISNOTREADONLY))) _
					AndAlso (ci.PermissionTypeID Is Nothing OrElse (ci.PermissionTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PERMISSIONTYPEID) = ci.PermissionTypeID)) _
					Select row).ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for PermissionType", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so when nothing matches the result
				' is an empty clone with the same columns.
				If rows IsNot Nothing AndAlso rows.Count > 0 Then
					ci.MasterData = rows.CopyToDataTable
				Else
					ci.MasterData = MasterData.Clone
				End If
			Else
				'All rows requested
				ci.MasterData = MasterData.Copy
			End If
			Return ci
		End Function

#End Region

	End Class

End Namespace
