Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.Log
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary

#Region "Fields"

Public Module Fields
''' <summary>
'''     Stores the database Column name.
''' </summary>
#Region "Variable: AssetCount - Data Type: Integer"
	Public ASSETCOUNT As String = "ASSETCOUNT"
#End Region

''' <summary>
'''     Stores the database Column name.
''' </summary>
#Region "Variable: AssetTypeID - Data Type: Integer"
	Public ASSETTYPEID As String = "ASSETTYPEID"
#End Region

''' <summary>
'''     Stores the database Column name.
''' </summary>
#Region "Variable: AssetTypeName - Data Type: String"
	Public ASSETTYPENAME As String = "ASSETTYPENAME"
#End Region

''' <summary>
'''     Stores the database Column name.
''' </summary>
#Region "Variable: ConsignmentClientID - Data Type: Integer"
	Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
#End Region

''' <summary>
'''     Stores the database Column name.
''' </summary>
#Region "Variable: ConsignmentClientName - Data Type: String"
	Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
#End Region
End Module

#End Region

#Region "CacheItem"

''' <summary>
''' One cached result of the summary procedure, keyed by AssetTypeID and ConsignmentClientID, from
''' which ApplyLinq derives filtered copies.
''' </summary>
Public Class CacheItem

	Inherits Common.DAL.Framework.CacheItem

#Region "Properties"

	Public Property AssetTypeID() As Nullable(Of Integer)
	Public Property ConsignmentClientID() As Nullable(Of Integer)

	''' <summary>
	'''     Returns the collection of SqlParameters which were passed in the request for a requested DataTable and can be used to identify it within the cache.
	''' </summary>
	Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
		Get
			' Rebuilt on every read, so it always reflects the current ID values.
			Return New List(Of SqlParameter) From {
			ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
			ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID)
			}
		End Get
	End Property

	''' <summary>
	'''     Returns the collection of Parameters used to filter a cache using Linq.
	''' </summary>
	Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
		Get
			Dim list As New List(Of SqlParameter)
			list.AddRange(SQLParameters)
			Return list
		End Get
	End Property

#End Region

#Region "Constructors"

	''' <summary>
	'''     Instantiates an empty instance.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	'''     Instantiates a new instance, populating the parameter properties to match those values used to fetch the data.
	''' </summary>
	Public Sub New(ByVal AssetTypeID As Nullable(Of Integer), ByVal ConsignmentClientID As Nullable(Of Integer))
		Me.AssetTypeID = AssetTypeID
		Me.ConsignmentClientID = ConsignmentClientID

	End Sub

	''' <summary>
	'''     Returns a new instance, cloning this instance but filtering the records to those whose values match the specified filters.
	''' </summary>
	Public Overloads Function ApplyLinq(ByVal AssetTypeID As Nullable(Of Integer), ByVal ConsignmentClientID As Nullable(Of Integer)) As CacheItem

		Dim newitem = New CacheItem(Me.AssetTypeID, Me.ConsignmentClientID)
		newitem.AssetTypeID = AssetTypeID
		newitem.ConsignmentClientID = ConsignmentClientID

		' Carrying the ID, expiry and procedure details over keeps the filtered copy tied to the
		' same cache entry.
		newitem.CacheItemID = CacheItemID
		newitem.CacheExpiryMins = CacheExpiryMins
		newitem.ExpiryDateTime = ExpiryDateTime
		newitem.ProcName = ProcName
		newitem.RootName = RootName
		newitem.RootDisplayName = RootDisplayName

		' Keeps the truncation flag so callers still know the source held more rows than were
		' kept.
		newitem.IsMaxRows = IsMaxRows

		''Now use Linq to reduce to just desired rows
		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

			Dim rows As IEnumerable(Of DataRow)
			Try
				' A filter with no value matches every row. A set filter matches only equal IDs,
				' so DBNull rows never match it. Example: AssetTypeID 3 with no client keeps every
				' ASSETTYPEID 3 row, whatever its client.
				rows = (From row In MasterData
									 Where _
																 ((Not newitem.AssetTypeID.HasValue OrElse (newitem.AssetTypeID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.ASSETTYPEID) = newitem.AssetTypeID)) AndAlso _
													(Not newitem.ConsignmentClientID.HasValue OrElse (newitem.ConsignmentClientID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.CONSIGNMENTCLIENTID) = newitem.ConsignmentClientID)))
									 Select row).ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for SalesOrderLine_IsCheckedInServiceContractReqSummary", ex)
			End Try

			' The query has already run inside the Try; Count and CopyToDataTable read the list. CopyToDataTable
			' throws on an empty sequence, so no matches fall back to an empty Clone that keeps
			' the column schema.
			If rows IsNot Nothing AndAlso rows.Count > 0 Then
				''rows found
				newitem.MasterData = rows.CopyToDataTable()
			Else
				''no rows - clone to keep schema
				newitem.MasterData = MasterData.Clone
			End If

		Else
			' Copy duplicates schema and rows, so changes to the result do not reach the cached
			' MasterData.
			newitem.MasterData = MasterData.Copy
		End If

		Return newitem

	End Function

#End Region

End Class

#End Region

End Namespace
