Imports Microsoft.Data
Imports GALROREN.Common.DAL.Constants

Namespace Silos.Location

	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

		Public Property LocationID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From {
					GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim ParamList As New List(Of SqlClient.SqlParameter)
				ParamList.AddRange(SQLParameters)
				Return ParamList
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(LocationID As Integer?)
			Me.LocationID = LocationID

		End Sub

		''' <summary>
		''' Returns a new item holding only the rows whose LOCATIONID equals the given value.
		''' Nothing keeps every row. This item's MasterData is left as it is.
		''' </summary>
		Public Function ApplyLinq(LocationID As Integer?) As CacheItem

			Dim NewCacheItem As New CacheItem(Me.LocationID)
			NewCacheItem.LocationID = LocationID
			NewCacheItem.CacheItemID = Me.CacheItemID
			NewCacheItem.CacheExpiryMins = Me.CacheExpiryMins
			NewCacheItem.ExpiryDateTime = Me.ExpiryDateTime
			NewCacheItem.ProcName = Me.ProcName
			NewCacheItem.RootName = Me.RootName
			NewCacheItem.RootDisplayName = Me.RootDisplayName
			NewCacheItem.IsMaxRows = Me.IsMaxRows

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

				'Table level filtering
				Dim result As IEnumerable(Of DataRow)
				Try
					result = From row In MasterData
							Where (NewCacheItem.LocationID Is Nothing OrElse (NewCacheItem.LocationID IsNot Nothing AndAlso NewCacheItem.LocationID = row.Field(Of Integer?)(Fields.LOCATIONID)))
							Select row
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for Location", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone
				' gives a table with the same columns and no rows.
				If result IsNot Nothing AndAlso result.Count > 0 Then
					NewCacheItem.MasterData = result.CopyToDataTable
				Else
					NewCacheItem.MasterData = MasterData.Clone
				End If
			Else
				' Copy duplicates schema and rows, so the new item never shares a table with this
				' one.
				NewCacheItem.MasterData = MasterData.Copy
			End If

			Return NewCacheItem

		End Function

	End Class

End Namespace

#Region "Column Metadata"

Namespace Silos.Location

	Public Module Fields
		Public LOCATIONID As String = "LOCATIONID"
		Public LOCATIONNAME As String = "LOCATIONNAME"
	End Module

End Namespace

#End Region
