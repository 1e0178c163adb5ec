' Holds one cached ServiceItem_List result: the three arguments it was fetched with, plus
' base-class data such as the row table and its expiry. SQLParameters turns those arguments into
' procedure parameters for the fetch in the API. ApplyLinq builds a filtered copy for the caller,
' leaving the cached item and its table untouched.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ServiceItem_List

	Public Class CacheItem
		Inherits Framework.CacheItem
		'parameters

		Public Property ServiceContractID As Integer?
		Public Property ServiceItemTypeID As Integer?
		''' <summary>
		''' False means no active filter rather than inactive-only, both when matching cache entries
		''' and inside ApplyLinq.
		''' </summary>
		Public Property IsActive As Boolean

		'default constructor
		Public Sub New()
		End Sub

		'overloaded constructor - mainly to pass in the source columns..
		Public Sub New(ByVal ServiceContractID As Integer?,
		  ByVal ServiceItemTypeID As Integer?,
		  ByVal IsActive As Boolean)
			Me.ServiceContractID = ServiceContractID
			Me.ServiceItemTypeID = ServiceItemTypeID
			Me.IsActive = IsActive
		End Sub

		''' <summary>
		''' Builds fresh parameter objects on every read.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
				    ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, Me.ServiceContractID),
				    ParameterHelper.CreateParameter("ServiceItemTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ServiceItemTypeID),
				    ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive)
				    }
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim x As New List(Of SqlParameter)
				x.AddRange(SQLParameters)
				Return x
			End Get
		End Property

		''' <summary>
		''' Copies the cache metadata onto a new item that takes the caller's type and active
		''' arguments, then filters this item's table by them; for example, type 3 with IsActive
		''' True keeps rows whose SERVICEITEMTYPEID is 3 and ISACTIVE is true, while Nothing and
		''' False keep every row.
		''' </summary>
		Public Function ApplyLinq(
		 ByVal ServiceItemTypeID As Integer?,
		 ByVal IsActive As Boolean) As CacheItem
			Dim result As New CacheItem(ServiceContractID, Me.ServiceItemTypeID, Me.IsActive)

			result.ServiceItemTypeID = ServiceItemTypeID
			result.IsActive = IsActive

			result.CacheItemID = CacheItemID
			result.CacheExpiryMins = CacheExpiryMins
			result.ExpiryDateTime = ExpiryDateTime
			result.ProcName = ProcName
			result.RootName = RootName
			result.RootDisplayName = RootDisplayName
			result.IsMaxRows = IsMaxRows

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim linqResult As IEnumerable(Of DataRow) = Nothing

				Try
					linqResult = (From row In MasterData.AsEnumerable
					              Where (result.ServiceItemTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.SERVICEITEMTYPEID) = result.ServiceItemTypeID) AndAlso
					                (Not result.IsActive OrElse
					                 (result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE) = True))
					              Select row).ToList()
				Catch ex As Exception
					' Field conversion failures, such as a missing or mistyped column, surface
					' wrapped under this silo's name.
					Throw New Exception("Linq filtering exception for ServiceItem_List", ex)
				End Try

				If linqResult IsNot Nothing AndAlso linqResult.Count > 0 Then
					result.MasterData = linqResult.CopyToDataTable
				Else
					' No matching rows gives an empty table with the same columns, because
					' CopyToDataTable cannot build a table from an empty sequence.
					result.MasterData = MasterData.Clone
				End If

			Else
				' Copy duplicates both the schema and the rows.
				result.MasterData = MasterData.Copy
			End If

			Return result
		End Function

	End Class

End Namespace
