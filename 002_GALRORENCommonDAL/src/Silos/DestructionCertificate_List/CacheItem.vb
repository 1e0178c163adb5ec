' Holds one set of destruction-certificate filters and the result table they produced. The filters
' serve as the cache key Get compares against, and SQLParameters turns them into the stored
' procedure's inputs. ApplyLinq narrows a cached table by the three integer filters into a
' separate CacheItem, leaving the cached rows untouched.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DestructionCertificate_List
Public Class CacheItem
	Inherits Framework.CacheItem

	''' <summary>
	''' These seven values are compared by Get to decide whether a cached entry can answer a
	''' request.
	''' </summary>
	Public Property DBSearchText As String
	Public Property AssetTypeID As Integer?
	Public Property ConsignmentClientID As Integer?
	Public Property DestroyedDateFrom As Date?
	Public Property DestroyedDateTo As Date?
	Public Property DestructionCertificateStatusID As Integer?
	Public Property SalesOrderNo As Integer?

	''' <summary>
	''' Builds a new list on each read, named to match the stored procedure's parameters.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
										ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
										ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
										ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
										ParameterHelper.CreateParameter("DestroyedDateFrom", SqlDbType.Date, ParameterDirection.Input, DestroyedDateFrom),
										ParameterHelper.CreateParameter("DestroyedDateTo", SqlDbType.Date, ParameterDirection.Input, DestroyedDateTo),
										ParameterHelper.CreateParameter("DestructionCertificateStatusID", SqlDbType.Int, ParameterDirection.Input, DestructionCertificateStatusID),
										ParameterHelper.CreateParameter("SalesOrderNo", SqlDbType.Int, ParameterDirection.Input, SalesOrderNo)
			}
		End Get
	End Property

	''' <summary>
	''' A separate list holding the same seven parameters as SQLParameters.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim result As New List(Of SqlParameter)
			result.AddRange(SQLParameters)
			Return result
		End Get
	End Property
	Public Sub New()

	End Sub

	Public Sub New(DBSearchText As String, AssetTypeID As Integer?, ConsignmentClientID As Integer?, DestroyedDateFrom As Date?, DestroyedDateTo As Date?, DestructionCertificateStatusID As Integer?, SalesOrderNo As Integer?)
		Me.DBSearchText = DBSearchText
		Me.AssetTypeID = AssetTypeID
		Me.ConsignmentClientID = ConsignmentClientID
		Me.DestroyedDateFrom = DestroyedDateFrom
		Me.DestroyedDateTo = DestroyedDateTo
		Me.DestructionCertificateStatusID = DestructionCertificateStatusID
		Me.SalesOrderNo = SalesOrderNo
	End Sub

	Public Function ApplyLinq(AssetTypeID As Integer?, ConsignmentClientID As Integer?, DestructionCertificateStatusID As Integer?) As CacheItem

		' Starts from this entry's values, then replaces the three integer filters with the
		' requested ones. The returned item therefore reports what was asked for, while its search
		' text and dates are the cached ones that Get matched.
		Dim filteredCacheItem As New CacheItem(DBSearchText, Me.AssetTypeID, Me.ConsignmentClientID, DestroyedDateFrom, DestroyedDateTo, Me.DestructionCertificateStatusID, SalesOrderNo) With
		{
			 .AssetTypeID = AssetTypeID,
			 .ConsignmentClientID = ConsignmentClientID,
			 .DestructionCertificateStatusID = DestructionCertificateStatusID,
			.CacheItemID = Me.CacheItemID,
			.CacheExpiryMins = Me.CacheExpiryMins,
			.ExpiryDateTime = Me.ExpiryDateTime,
			.ProcName = Me.ProcName,
			.RootName = Me.RootName,
			.RootDisplayName = Me.RootDisplayName,
			.IsMaxRows = Me.IsMaxRows
		}

		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Dim filteredResults As IEnumerable(Of DataRow)

			Try
				' A Nothing filter lets every row through for that field. Example: status 3 with
				' no asset or client filter keeps only rows whose status is 3.
				filteredResults = (From row In MasterData
													 Where ((filteredCacheItem.AssetTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETTYPEID) = filteredCacheItem.AssetTypeID) AndAlso
																	(filteredCacheItem.ConsignmentClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = filteredCacheItem.ConsignmentClientID) AndAlso
																	(filteredCacheItem.DestructionCertificateStatusID Is Nothing OrElse row.Field(Of Integer?)(Fields.DESTRUCTIONCERTIFICATESTATUSID) = filteredCacheItem.DestructionCertificateStatusID))
													 Select row).ToList()
			Catch ex As Exception
				' Wraps the failure with the list's name and keeps the cause as the inner
				' exception.
				Throw New Exception("Linq filtering exception for DestructionCertificate_List", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so no matches yields Clone instead: the
			' same columns with no rows.
			If filteredResults IsNot Nothing AndAlso filteredResults.Count > 0 Then
				filteredCacheItem.MasterData = filteredResults.CopyToDataTable
			Else
				filteredCacheItem.MasterData = MasterData.Clone
			End If
		Else
			' Copy gives the caller its own table rather than the cached one.
			filteredCacheItem.MasterData = MasterData.Copy
		End If
		Return filteredCacheItem
	End Function
End Class
End Namespace
